' A modal form where the user picks which kind of new document to create. Each program button
' writes a fixed code into DResult and closes the form without setting DialogResult, so callers
' read DResult to learn the choice. A program button can be enabled only while its presence flag
' is true and the file name box holds text. Cancel closes with DialogResult.Cancel, and hovering a
' button sets its tooltip.
Imports System.Windows.Forms
Public Class Dialog_nuovo

    ''' <summary>
    ''' Backing store for DResult. It stays Nothing unless a program button is clicked, so after
    ''' Cancel it still holds whatever it held before.
    ''' </summary>
    Private m_Dresult As String
    Public Property DResult() As String
        Get
            Return Me.m_Dresult
        End Get
        Set(ByVal Value As String)
            Me.m_Dresult = Value
        End Set
    End Property


    Private Sub OK_Button_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs)
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles Cancel_Button.Click

        ' DialogResult is set before Close so that ShowDialog returns Cancel to the caller.
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The program buttons start disabled in the designer and are enabled here only while the
    ''' file name field holds some text.
    ''' </summary>
    Private Sub T_Nome_file_TextChanged(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles T_Nome_file.TextChanged

        ' When a presence flag is false, its button is never touched here and keeps its designer
        ' state even after a name is typed. For example, with excell_present False, typing "a"
        ' leaves Excel_newButton disabled.
        If excell_present Then
            ' Clearing the box sets Enabled back to False, so a button stays usable only while the
            ' name is non-empty.
            Excel_newButton.Enabled = T_Nome_file.Text <> ""
        End If

        If word_present Then
            Word_newButton.Enabled = T_Nome_file.Text <> ""
        End If

        If power_present Then
            PowerPoint_newButton.Enabled = T_Nome_file.Text <> ""
        End If

        If publisher_present Then
            Publisher_newButton.Enabled = T_Nome_file.Text <> ""
        End If


        If opendoc_present Then
            Write_newButton.Enabled = T_Nome_file.Text <> ""
        End If

        If openxls_present Then
            Calc_newButton.Enabled = T_Nome_file.Text <> ""
        End If

    End Sub

    Private Sub Excel_newButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Excel_newButton.Click
        ' This code string is the only record of which button was pressed. The other handlers
        ' below follow the same pattern with their own fixed codes.
        DResult = "EXCELL"

        Me.Close()
    End Sub

    Private Sub Word_newButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Word_newButton.Click
        DResult = "WORD"


        Me.Close()
    End Sub

    Private Sub Write_newButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Write_newButton.Click
        DResult = "WRITE"


        Me.Close()
    End Sub

    Private Sub Calc_newButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Calc_newButton.Click
        DResult = "CALC"


        Me.Close()
    End Sub

    Private Sub PowerPoint_newButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PowerPoint_newButton.Click
        DResult = "POWERPOINT"


        Me.Close()
    End Sub

    Private Sub Publisher_newButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Publisher_newButton.Click
        DResult = "PUBLISHER"


        Me.Close()
    End Sub

    ''' <summary>
    ''' SetToolTip runs on every MouseEnter. Calling it again only replaces the text with the same
    ''' string, so repeated hovering adds nothing.
    ''' </summary>
    Private Sub Calc_newButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Calc_newButton.MouseEnter
        ToolTip1.SetToolTip(Me.Calc_newButton, "Crea un nuovo documento OpenOffice CALC")

    End Sub

    Private Sub Excel_newButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Excel_newButton.MouseEnter
        ToolTip1.SetToolTip(Me.Excel_newButton, "Crea un nuovo documento Microsoft EXCEL")
    End Sub

    Private Sub PowerPoint_newButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PowerPoint_newButton.MouseEnter
        ToolTip1.SetToolTip(Me.PowerPoint_newButton, "Crea un nuovo documento Microsoft POWERPOINT")
    End Sub

    Private Sub Publisher_newButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Publisher_newButton.MouseEnter
        ToolTip1.SetToolTip(Me.Publisher_newButton, "Crea un nuovo documento Microsoft PUBLISHER")
    End Sub

    Private Sub Word_newButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Word_newButton.MouseEnter
        ToolTip1.SetToolTip(Me.Word_newButton, "Crea un nuovo documento Microsoft WORD")
    End Sub

    Private Sub Write_newButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Write_newButton.MouseEnter
        ToolTip1.SetToolTip(Me.Write_newButton, "Crea un nuovo documento OpenOffice WRITE")
    End Sub

End Class
