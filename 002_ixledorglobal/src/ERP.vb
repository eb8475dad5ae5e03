''' <summary>
''' Declares an empty public class with no members, state or behavior.
''' </summary>
Public Class ERP
End Class
