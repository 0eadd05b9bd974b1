''' <summary>
''' Receives Solid Edge add-in command events through the WithEvents field m_addinEvents and
''' forwards every executed command ID to SE.Cadfunctions. The handlers only fire once m_addinEvents
''' has been assigned an event source.
''' </summary>
Friend Class Commands

    Public m_SEapp As SolidEdgeFramework.Application
    Public m_myAddIn As SolidEdgeFramework.AddIn
    Public WithEvents m_addinEvents As SolidEdgeFramework.DISEAddInEvents_Event

    Public Sub m_addinEvents_OnCommand(ByVal nCmdID As Integer) Handles m_addinEvents.OnCommand
        SE.Cadfunctions(nCmdID)
    End Sub

    Private Sub m_addinEvents_OnCommandHelp(ByVal hFrameWnd As Integer, ByVal uHelpCommand As Integer, ByVal nCmdID As Integer) Handles m_addinEvents.OnCommandHelp
    End Sub

    Private Sub m_addinEvents_OnCommandUpdateUI(ByVal nCmdID As Integer, ByRef lCmdFlags As Integer, ByRef MenuItemText As String, ByRef nIDBitmap As Integer) Handles m_addinEvents.OnCommandUpdateUI

        ' Command 27 gets flag value 3 only while activeLang is "german", and command 28 only
        ' while it is "english"; otherwise, and for every other ID, the flag is 9.
        Select Case nCmdID
            Case 27
                If activeLang = "german" Then
                    lCmdFlags = 3
                Else
                    lCmdFlags = 9
                End If
            Case 28
                If activeLang = "english" Then
                    lCmdFlags = 3
                Else
                    lCmdFlags = 9
                End If
            Case Else
                lCmdFlags = 9
        End Select

    End Sub

End Class
