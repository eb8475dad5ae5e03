' Shared helpers for XML file persistence, half-away-from-zero rounding, database null conversion,
' checking values against length and range limits, and renumbering a list of position records. The
' pusf_value overloads take the caller's member name through CallerMemberName, so a caller that
' omits the last argument has its own name shown in the German error text. The Decimal, Single and
' Double overloads pass accepted values through pusf_commercial_round. No state is kept between
' calls, so the methods can be called in any order.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Holds only stateless helpers; every member is Shared except the Double? overload of pusf_value,
''' which needs an instance of functions.
''' </summary>
Public Class functions

    ''' <summary>
    ''' Reads an XML file back into an object and returns it; the ByRef objekt is only used for its
    ''' runtime type and is not reassigned. Any failure, such as a missing file, unreadable XML or a
    ''' type mismatch, is caught and turns into a return of Nothing rather than an exception.
    ''' </summary>
    Public Shared Function pusf_default_Deserialisieren(Of T)(ByVal pfad As String, ByRef objekt As T)
        Dim m_ResultState As New system_config.ResultState(DialogResult.Yes)

        Try
            ' The serializer is built from the runtime type of objekt, not from T, so objekt must
            ' be an existing instance; if it is Nothing, GetType fails and the catch returns
            ' Nothing.
            Dim p_Type As System.Type = objekt.GetType()
            Dim ser As New System.Xml.Serialization.XmlSerializer(p_Type)
            Dim nREADER As XmlReader
            ' FileMode.Open requires the file to exist already, and read-only access allows
            ' reading a file that cannot be written.
            Using fs As New FileStream(pfad, FileMode.Open, FileAccess.Read)
                nREADER = XmlReader.Create(fs)
                ' Returning inside the Using block still disposes the stream before the caller
                ' gets the result.
                Return CType(ser.Deserialize(nREADER), T)
            End Using
        Catch ex As Exception
            m_ResultState.successful = False
            m_ResultState.ex = ex
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Writes objekt as XML to pfad; any error goes back to the caller, unlike the read method,
    ''' which swallows errors.
    ''' </summary>
    Public Shared Sub puss_default_Serialisieren(Of T)(ByVal pfad As String, ByVal objekt As T)

        Try
            Dim ns As New XmlSerializerNamespaces()
            ' Registering one empty prefix with an empty namespace keeps XmlSerializer from adding
            ' its default xsi and xsd namespace declarations to the root element.
            ns.Add(String.Empty, String.Empty)

            ' StreamWriter with only a path creates the file or overwrites an existing one.
            Using ms As New System.IO.StreamWriter(pfad)
                Dim ser As New System.Xml.Serialization.XmlSerializer(objekt.GetType())

                ser.Serialize(ms, objekt, ns)
                ms.Flush()
            End Using
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Rounds half away from zero to dec_places digits; the -99 default means two digits. Example
    ''' with the default: 1.125 becomes 112.5, plus 0.5 gives 113, floor 113, divided by 100 gives
    ''' 1.13; -1.125 gives -1.13 through the saved sign.
    ''' </summary>
    Public Shared Function pusf_round(ByVal value As Double, Optional ByVal dec_places As Integer = -99) As Double
        If dec_places = -99 Then
            ' The sign is stripped and restored so that negative numbers round away from zero too;
            ' for a value of 0 the sign is 0, so 0 is returned.
            Dim sign = Math.Sign(value)
            value = Math.Abs(value)
            value *= Math.Pow(10, 2)
            value += 0.5
            value = Math.Floor(value) / Math.Pow(10, 2)
            Return sign * value
        Else
            Dim sign = Math.Sign(value)
            value = Math.Abs(value)
            value *= Math.Pow(10, dec_places)
            value += 0.5
            value = Math.Floor(value) / Math.Pow(10, dec_places)
            Return sign * value
        End If
    End Function

    ''' <summary>
    ''' Turns a database DBNull.Value into Nothing and returns any other object as it is, so results
    ''' read from a data row can be used as ordinary values.
    ''' </summary>
    Public Shared Function pusf_check_DBNULL(obj As Object)
        Try
            If obj IsNot DBNull.Value Then
                Return obj
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts in the direction opposite to pusf_check_DBNULL: a reference that is Nothing becomes
    ''' DBNull.Value, which database parameters accept as a null.
    ''' </summary>
    Public Shared Function pusf_check_Nothing(Of T)(ByVal obj As T)
        Try
            ' Integer arguments take their own branch and never become DBNull.Value.
            If TypeOf obj Is Integer Then
                If obj.Equals(Nothing) Then
                    Return 0
                Else
                    Return obj
                End If
            Else
                If obj Is Nothing Then
                    Return DBNull.Value
                Else
                    Return obj
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Same half-away-from-zero rounding as pusf_round, but the caller must give the number of
    ''' decimals. Example with 2 decimals: 12.125 becomes 1212.5, then 1213 after adding 0.5 and
    ''' flooring, and then 12.13.
    ''' </summary>
    Public Shared Function pusf_commercial_round(ByVal value As Double, ByVal decimals As Integer) As Double
        Try
            Dim sign = Math.Sign(value)
            value = Math.Abs(value)
            value *= Math.Pow(10, decimals)
            value += 0.5
            value = Math.Floor(value) / Math.Pow(10, decimals)
            Return sign * value
        Catch ex As Exception
            Return value
        End Try
    End Function

    ''' <summary>
    ''' Checks a string against a maximum length, where 0 means no limit, and against a
    ''' required-field flag. A non-empty value within the limit is returned unchanged. Nothing and
    ''' the empty string both return Nothing unless the field is required, in which case the method
    ''' throws.
    ''' </summary>
    Public Shared Function pusf_value(_value As String, Optional ByVal _max_length As Integer = 0, Optional ByVal _compulsory_field As Boolean = False, <System.Runtime.CompilerServices.CallerMemberName> Optional _property_name As String = Nothing) As String
        Try
            If Not _value Is Nothing AndAlso _value.Length > 0 Then
                If _max_length = 0 Then
                    Return _value
                ElseIf Not _value Is Nothing AndAlso _value.Length <= _max_length Then
                    Return _value
                Else
                    ' The field name in the message is the member name minus its first three
                    ' characters, with underscores turned into spaces; for example "pr_order_no"
                    ' becomes "order no". The name must be longer than three characters for Right
                    ' to work here.
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Feldlänge von " & _max_length & " Zeichen beachten! Aktuelle Feldlänge: " & _value.Length & vbNewLine & "Fehlerhafter Feldinhalt: " & _value & vbNewLine & "Der Vorgang wird abgebrochen.")
                End If
            Else
                If _compulsory_field Then
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Pflichtfeld: bitte Wert eingeben." & vbNewLine & "Der Vorgang wird abgebrochen.")
                End If
            End If

            Return Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' For numbers, _max_length is a count of digits: the value must be below 10 to the power
    ''' _max_length. Example with _max_length 3: 0 to 999 pass, 1000 throws with maximum 999, and
    ''' -999 to -1 pass only while _negative is True. A value of 0 for _max_length skips every range
    ''' and sign check.
    ''' </summary>
    Public Shared Function pusf_value(_value As Integer?, Optional ByVal _max_length As Integer = 0, Optional ByVal _negative As Boolean = True, Optional ByVal _compulsory_field As Boolean = False, <System.Runtime.CompilerServices.CallerMemberName> Optional _property_name As String = Nothing) As Integer?
        Try
            If _value.HasValue Then

                If _max_length = 0 Then
                    Return _value
                ElseIf _value >= 0 AndAlso _value < Math.Pow(10, _max_length) Then
                    Return _value
                ElseIf _value >= Math.Pow(10, _max_length) Then
                    ' Math.Pow returns a Double, so the limit is converted with CLng to print as
                    ' an integer; 10^3 - 1 prints as 999.
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Maximalwert " & CLng(Math.Pow(10, _max_length) - 1).ToString & " beachten! Aktueller Wert: " & _value & vbNewLine & "Der Vorgang wird abgebrochen.")
                ElseIf _negative Then
                    If _value > Math.Pow(10, _max_length) * -1 Then
                        Return _value
                    Else
                        ' The printed minimum works out to 1 - 10^n; for n = 3 that is 1000 - 2000
                        ' + 1 = -999, which matches the strict greater-than test above.
                        Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Minimalwert " & CLng(Math.Pow(10, _max_length) - Math.Pow(10, _max_length) * 2 + 1).ToString & " beachten! Aktueller Wert: " & _value & vbNewLine & "Der Vorgang wird abgebrochen.")
                    End If
                Else
                    ' Negative input with _negative False is rejected whatever its size.
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Kein negativer Wert möglich! Aktueller Wert: " & _value & vbNewLine & "Der Vorgang wird abgebrochen.")
                End If
            Else
                If _compulsory_field Then
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Pflichtfeld: bitte Wert eingeben." & vbNewLine & "Der Vorgang wird abgebrochen.")
                Else
                    Return Nothing
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same digit-count range and sign rules as the Integer? overload, applied to Long?; the
    ''' comparisons go through Double because Math.Pow returns Double.
    ''' </summary>
    Public Shared Function pusf_value(_value As Long?, Optional ByVal _max_length As Integer = 0, Optional ByVal _negative As Boolean = True, Optional ByVal _compulsory_field As Boolean = False, <System.Runtime.CompilerServices.CallerMemberName> Optional _property_name As String = Nothing) As Long?
        Try
            If _value.HasValue Then
                If _max_length = 0 Then
                    Return _value
                ElseIf _value >= 0 AndAlso _value < Math.Pow(10, _max_length) Then
                    Return _value
                ElseIf _value >= Math.Pow(10, _max_length) Then
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Maximalwert " & CLng(Math.Pow(10, _max_length) - 1).ToString & " beachten! Aktueller Wert: " & _value & vbNewLine & "Der Vorgang wird abgebrochen.")
                ElseIf _negative Then
                    If _value > Math.Pow(10, _max_length) * -1 Then
                        Return _value
                    Else
                        Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Minimalwert " & CLng(Math.Pow(10, _max_length) - Math.Pow(10, _max_length) * 2 + 1).ToString & " beachten! Aktueller Wert: " & _value & vbNewLine & "Der Vorgang wird abgebrochen.")
                    End If
                Else
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Kein negativer Wert möglich! Aktueller Wert: " & _value & vbNewLine & "Der Vorgang wird abgebrochen.")
                End If
            Else
                If _compulsory_field Then
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Pflichtfeld: bitte Wert eingeben." & vbNewLine & "Der Vorgang wird abgebrochen.")
                Else
                    Return Nothing
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same range and sign rules as the Integer? overload, but each accepted value is also rounded
    ''' to _decimal_place digits (default 2) by pusf_commercial_round, which works in Double.
    ''' Example with defaults: 12.125 is returned as 12.13.
    ''' </summary>
    Public Shared Function pusf_value(_value As Decimal?, Optional ByVal _max_length As Integer = 0, Optional ByVal _negative As Boolean = True, Optional ByVal _compulsory_field As Boolean = False, Optional ByVal _decimal_place As Integer = 2, <System.Runtime.CompilerServices.CallerMemberName> Optional _property_name As String = Nothing) As Decimal?
        Try
            If _value.HasValue Then
                If _max_length = 0 Then
                    ' The range checks use the value as passed in, and rounding is applied only to
                    ' the value being returned.
                    Return pusf_commercial_round(_value.Value, _decimal_place)
                ElseIf _value >= 0 AndAlso _value < Math.Pow(10, _max_length) Then
                    Return pusf_commercial_round(_value.Value, _decimal_place)
                ElseIf _value >= Math.Pow(10, _max_length) Then
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Maximalwert " & CLng(Math.Pow(10, _max_length) - 1).ToString & " beachten! Aktueller Wert: " & _value & vbNewLine & "Der Vorgang wird abgebrochen.")
                ElseIf _negative Then
                    If _value > Math.Pow(10, _max_length) * -1 Then
                        Return pusf_commercial_round(_value.Value, _decimal_place)
                    Else
                        Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Minimalwert " & CLng(Math.Pow(10, _max_length) - Math.Pow(10, _max_length) * 2 + 1).ToString & " beachten! Aktueller Wert: " & _value & vbNewLine & "Der Vorgang wird abgebrochen.")
                    End If
                Else
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Kein negativer Wert möglich! Aktueller Wert: " & _value & vbNewLine & "Der Vorgang wird abgebrochen.")
                End If
            Else
                If _compulsory_field Then
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Pflichtfeld: bitte Wert eingeben." & vbNewLine & "Der Vorgang wird abgebrochen.")
                Else
                    Return Nothing
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Single? version of the rounding overload; the value is widened to Double for the range
    ''' checks and the rounding, and the result is narrowed back to Single.
    ''' </summary>
    Public Shared Function pusf_value(_value As Single?, Optional ByVal _max_length As Integer = 0, Optional ByVal _negative As Boolean = True, Optional ByVal _compulsory_field As Boolean = False, Optional ByVal _decimal_place As Integer = 2, <System.Runtime.CompilerServices.CallerMemberName> Optional _property_name As String = Nothing) As Single?
        Try
            If _value.HasValue Then

                If _max_length = 0 Then
                    Return pusf_commercial_round(_value, _decimal_place)
                ElseIf _value >= 0 AndAlso _value < Math.Pow(10, _max_length) Then
                    Return pusf_commercial_round(_value, _decimal_place)
                ElseIf _value >= Math.Pow(10, _max_length) Then
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Maximalwert " & CLng(Math.Pow(10, _max_length) - 1).ToString & " beachten! Aktueller Wert: " & _value & vbNewLine & "Der Vorgang wird abgebrochen.")
                ElseIf _negative Then
                    If _value > Math.Pow(10, _max_length) * -1 Then
                        Return pusf_commercial_round(_value, _decimal_place)
                    Else
                        Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Minimalwert " & CLng(Math.Pow(10, _max_length) - Math.Pow(10, _max_length) * 2 + 1).ToString & " beachten! Aktueller Wert: " & _value & vbNewLine & "Der Vorgang wird abgebrochen.")
                    End If
                Else
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Kein negativer Wert möglich! Aktueller Wert: " & _value & vbNewLine & "Der Vorgang wird abgebrochen.")

                End If

            Else
                If _compulsory_field Then
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Pflichtfeld: bitte Wert eingeben." & vbNewLine & "Der Vorgang wird abgebrochen.")
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Double? version with the same rules; being an instance member, it is called through a
    ''' functions object and not through the class name.
    ''' </summary>
    Public Function pusf_value(_value As Double?, Optional ByVal _max_length As Integer = 0, Optional ByVal _negative As Boolean = True, Optional ByVal _compulsory_field As Boolean = False, Optional ByVal _decimal_place As Integer = 2, <System.Runtime.CompilerServices.CallerMemberName> Optional _property_name As String = Nothing) As Double?
        Try
            If _value.HasValue Then
                If _max_length = 0 Then
                    Return pusf_commercial_round(_value, _decimal_place)
                ElseIf _value >= 0 AndAlso _value < Math.Pow(10, _max_length) Then
                    Return pusf_commercial_round(_value, _decimal_place)
                ElseIf _value >= Math.Pow(10, _max_length) Then
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Maximalwert " & CLng(Math.Pow(10, _max_length) - 1).ToString & " beachten! Aktueller Wert: " & _value & vbNewLine & "Der Vorgang wird abgebrochen.")
                ElseIf _negative Then
                    If _value > Math.Pow(10, _max_length) * -1 Then
                        Return pusf_commercial_round(_value, _decimal_place)
                    Else
                        Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Minimalwert " & CLng(Math.Pow(10, _max_length) - Math.Pow(10, _max_length) * 2 + 1).ToString & " beachten! Aktueller Wert: " & _value & vbNewLine & "Der Vorgang wird abgebrochen.")
                    End If
                Else
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Kein negativer Wert möglich! Aktueller Wert: " & _value & vbNewLine & "Der Vorgang wird abgebrochen.")
                End If
            Else
                If _compulsory_field Then
                    Throw New System.Exception(Right(_property_name, _property_name.Length - 3).Replace("_", " ") & vbNewLine & "Pflichtfeld: bitte Wert eingeben." & vbNewLine & "Der Vorgang wird abgebrochen.")
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Renumbers lst_cls_position after the entry cls_pos changed its number from oldPos, then
    ''' writes the numbers start, start+steps, start+2*steps and so on in sorted order. Nothing
    ''' happens unless sort is True, cls_pos is given and its pos differs from oldPos.
    ''' </summary>
    Public Shared Sub puss_sort_lst_position(ByRef lst_cls_position As List(Of ixledor.[global].data.transactiondata.cls_position), sort As Boolean, delete As Boolean, start As Integer, steps As Integer, Optional cls_pos As ixledor.[global].data.transactiondata.cls_position = Nothing, Optional oldPos As Integer = 0)
        Try
            '2020CR017
            If sort Then
                ' run is the next number to hand out while renumbering; it starts at start and
                ' grows by steps for each entry.
                Dim run As Integer = start
                If cls_pos IsNot Nothing Then
                    If cls_pos.pos <> oldPos Then
                        ' When delete is True the shifting below is skipped, and only the sort and
                        ' renumber run, which pack the remaining numbers back into the start and
                        ' steps sequence.
                        If Not delete Then

                            'Nummer geändert
                            '--------------------------------------------------------------------------------
                            If cls_pos.pos < oldPos Then
                                'Neue Nummer kleiner als alte Nummer -> alle Zeilen zwischen
                                'den beiden Vorgängen nach unten rücken
                                For Each cP In lst_cls_position
                                    ' Entries are compared by reference, so the moved entry itself
                                    ' is never shifted.
                                    If cP IsNot cls_pos Then
                                        ' Moving up, for example with start 10, steps 10 and
                                        ' positions 10, 20, 30, 40: the entry at 40 gets 20, the
                                        ' others at 20 and 30 become 30 and 40, and the moved
                                        ' entry sorts into second place.
                                        If cP.pos >= cls_pos.pos Then
                                            cP.pos += steps
                                        End If
                                    End If
                                Next
                            ElseIf cls_pos.pos >= oldPos Then
                                'Neue Nummer größer als alte Nummer -> alle Zeilen zwischen
                                'den beiden Vorgängen nach oben rücken
                                For Each cP In lst_cls_position
                                    If cP IsNot cls_pos Then
                                        ' Moving down, for example the entry at 20 gets 40: the
                                        ' entries at 30 and 40 drop to 20 and 30, so the moved
                                        ' entry sorts last, and the renumbering gives 10, 20, 30,
                                        ' 40 again.
                                        If cP.pos > oldPos AndAlso cP.pos <= cls_pos.pos Then
                                            cP.pos -= steps
                                        End If
                                    End If
                                Next

                            End If
                        End If

                        ' List.Sort is not stable, so entries that share a pos may come out in
                        ' either order before they are renumbered.
                        lst_cls_position.Sort(Function(x, y) x.pos.CompareTo(y.pos))
                        ' Renumbering rewrites every pos, so any gaps or uneven spacing left by
                        ' the shifting disappear.
                        For Each j In lst_cls_position
                            j.pos = run
                            run += steps
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
