' Flashes one grid cell of a wcWarrant once, as the Elapsed handler of a System.Timers timer. The
' constructor captures the control, the warrant and the cell coordinates, and FlashActive then
' toggles that cell's back colour on each tick, reading the control's active page to check that
' the warrant is still shown.
Imports System.Timers

Public Class clsFlashActive
    Private Row As Integer
    Private Col As Integer
    Private oWc As wcWarrant
    Private oItem As Warrant

    Public Sub New(ByRef wcWar As wcWarrant, ByRef Item As Warrant, ByVal Row_ As Integer, ByVal Col_ As Integer)
        Try
            oWc = wcWar
            Row = Row_
            Col = Col_
            oItem = Item
        Catch ex As Exception
            Throw New Exception
        End Try
    End Sub

    Public Sub FlashActive(ByVal sender As Object, ByVal e As ElapsedEventArgs)
        Try
            If oWc.oPages.ActivePage.Warrants.Contains(oItem) Then
                ' One flash takes two ticks: the first turns a BgColor cell to FlashColor, and the
                ' second restores BgColor, redraws and stops. A cell that starts in any other
                ' colour is reset and stopped on the first tick.
                If oWc.gridlist.BackColorMatrix(Row, Col) = oWc.BgColor Then
                    oWc.gridlist.BackColorMatrix(Row, Col) = oWc.FlashColor
                    oWc.gridlist.DrawCell(Row, Col)
                Else
                    oWc.gridlist.BackColorMatrix(Row, Col) = oWc.BgColor
                    oWc.gridlist.DrawCell(Row, Col)
                    sender.stop()
                End If
            Else
                ' The warrant has left the active page, so the stored coordinates may no longer
                ' belong to it; the colour is reset without a redraw.
                oWc.gridlist.BackColorMatrix(Row, Col) = oWc.BgColor
                sender.stop()
            End If
        Catch ex As Exception
            ' The timer swallows what Elapsed throws, so the flash stops here and the error is
            ' reported as the control reports its own.
            sender.stop()
            Call DetectErrorMsg(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.ToString & ", " & System.Reflection.MethodInfo.GetCurrentMethod.ToString, ex)
        End Try
    End Sub
End Class
