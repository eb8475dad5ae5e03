''' <summary>
''' Contracts for receipts and their positions: each can load or delete by Guid, start a new one,
''' and save with an ask flag.
''' </summary>
Public Interface IReceipt

    Sub load_receipt(ByVal id As Guid)

    Sub new_receipt()

    Sub save_receipt(ByVal ask As Boolean)

    Sub delete_receipt(ByVal id As Guid)

End Interface

Public Interface IReceipt_Position
    Sub load_position(ByVal id As Guid)

    Sub new_position()

    Sub save_position(ByVal ask As Boolean)

    Sub delete_position(ByVal id As Guid)
End Interface
