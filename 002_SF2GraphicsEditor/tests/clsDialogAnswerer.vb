Imports System.Reflection

''' <summary>
''' Answers the modal dialogs that open while it lives, as a user would: it hands each new one to
''' the test's answer, and keeps the text of each message box.
''' </summary>
Public Class clsDialogAnswerer
    Implements IDisposable

    Protected WithEvents ctmrPoll As New Timer With {.Interval = 50}
    Protected cdelAnswer As Action(Of Form)
    Protected clstSeen As New List(Of Form)
    Protected clstMessages As New List(Of String)

    Public Sub New(ByVal pdelAnswer As Action(Of Form))
        Me.cdelAnswer = pdelAnswer
        Me.ctmrPoll.Start()
    End Sub

    ''' <summary>
    ''' Texts of the message boxes answered, in order
    ''' </summary>
    Public ReadOnly Property Messages() As List(Of String)
        Get
            Return Me.clstMessages
        End Get
    End Property

    Private Sub ctmrPoll_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles ctmrPoll.Tick
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If frm.Modal AndAlso frm.Visible AndAlso Not Me.clstSeen.Contains(frm) Then
                Me.clstSeen.Add(frm)
                Dim fldText As FieldInfo = frm.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                If fldText IsNot Nothing Then Me.clstMessages.Add(fldText.GetValue(frm))
                Me.cdelAnswer(frm)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clicks the button of the dialog that shows pstrText
    ''' </summary>
    Public Shared Sub Press(ByVal pfrm As Form, ByVal pstrText As String)
        FindAll(pfrm).OfType(Of Button)().First(Function(btn) btn.Text.Replace("&", "") = pstrText).PerformClick()
    End Sub

    ''' <summary>
    ''' Enters a path into a file or folder dialog and confirms it
    ''' </summary>
    Public Shared Sub ChoosePath(ByVal pfrm As Form, ByVal pstrPath As String)
        Dim objDialog As Object = pfrm.GetType().GetField("owner", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(pfrm)
        If TypeOf objDialog Is FolderBrowserDialog Then
            CType(objDialog, FolderBrowserDialog).SelectedPath = pstrPath
            Press(pfrm, "OK")
        Else
            ' The file name box is the one combo box that can be typed into
            FindAll(pfrm).OfType(Of ComboBox)().First(Function(cbo) cbo.GetType() Is GetType(ComboBox) AndAlso cbo.DropDownStyle = ComboBoxStyle.DropDown).Text = pstrPath
            Press(pfrm, IIf(TypeOf objDialog Is SaveFileDialog, "Save", "Open"))
        End If
    End Sub

    Protected Shared Function FindAll(ByVal pctl As Control) As IEnumerable(Of Control)
        Return pctl.Controls.Cast(Of Control)().SelectMany(Function(ctl) {ctl}.Concat(FindAll(ctl)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.ctmrPoll.Dispose()
    End Sub
End Class
