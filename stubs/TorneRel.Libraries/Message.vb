' Stand-in for the outside feed parser TorneRel.Libraries.BroadcastMsg.Message, which no registry
' serves. One line of the live feed: fields split on '|', field 0 the message type.
'   LE|Symbol|Time|Price|Change|Change_Rate|Prev_Close|LastVolume|BoardLot|Par|Ceiling|Floor|Sequence
'   IS|IndexName|Stock_Name_Abbreviations|Sub_Type_Field_Code|Index_Value|Change
Namespace TorneRel.Libraries.BroadcastMsg
    Public Class Message
        Public Enum SET_LE
            Symbol = 1
            Time = 2
            Price = 3
            Change = 4
            Change_Rate = 5
            Prev_Close = 6
            LastVolume = 7
        End Enum

        Public Enum SET_IS
            Stock_Name_Abbreviations = 2
            Sub_Type_Field_Code = 3
            Index_Value = 4
            Change = 5
        End Enum

        Private m_Fields() As String = {""}

        Public Sub DataInMsg(ByVal Text As String)
            m_Fields = If(Text, "").Trim().Split("|"c)
        End Sub

        Public ReadOnly Property MsgType As String
            Get
                Return m_Fields(0)
            End Get
        End Property

        ' A field past the end of the line reads as empty.
        Public Function GetValue(ByVal Index As Integer) As String
            If Index < 0 OrElse Index >= m_Fields.Length Then Return ""
            Return m_Fields(Index)
        End Function

        Public Function GetFieldCount() As Integer
            Return m_Fields.Length
        End Function
    End Class
End Namespace
