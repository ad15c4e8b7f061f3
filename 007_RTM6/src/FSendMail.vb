''' <summary>
''' Shows a mail-compose dialog. The caller sets the public fields before the form loads, and the
''' Load handler copies them into the controls, joining each recipient array with semicolons. The
''' send button checks the input, writes the edited sender, recipients, subject and body back into
''' the fields, and sets sendm before closing. sendm stays False on any other way out, so it marks a
''' confirmed send.
''' </summary>
Public Class FSendMail
    Public sendm As Boolean = False
    Public MailFROM As String = """"""
    ''' <summary>
    ''' After a send these hold Split results, so a blank box becomes a one-element array holding an
    ''' empty string, not Nothing.
    ''' </summary>
    Public MailTo() As Object
    Public MailCC() As Object
    Public MailBCC() As Object
    Public MailAttach As New Collection
    Public MailObject As String = """"""
    Public MailBody As String = """"""
    Public UseSSL As String = ""
    Public HostSmtp As String = """"""
    Public UserSMTP As String = """"""
    Public PswdSMTP As String = """"""


    ''' <summary>
    ''' The fields are read only here, so they must be set before the form is shown.
    ''' </summary>
    Private Sub FSendMail_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Button1.Image = InternalReflection.LoadImage(PATH_IMG & "\Imgs\email.png")
        Button2.Image = InternalReflection.LoadImage(PATH_IMG & "\imgs\smallplus.png")
        Button3.Image = InternalReflection.LoadImage(PATH_IMG & "\Imgs\smalldelete.png")
        Da.Text = Me.MailFROM
        If Not IsNothing(Me.MailTo) Then
            For Each mm In Me.MailTo
                ' A separator goes in only once the box has text, so {"a","b"} becomes "a;b".
                If Not tbA.Text = "" Then tbA.Text += ";"
                tbA.Text &= mm
            Next
        End If
        If Not IsNothing(Me.MailCC) Then
            For Each mm In Me.MailCC
                If Not tbCC.Text = "" Then tbCC.Text += ";"
                tbCC.Text &= mm
            Next
        End If
        If Not IsNothing(Me.MailBCC) Then
            For Each mm In Me.MailBCC
                If Not tbBCC.Text = "" Then tbBCC.Text += ";"
                tbBCC.Text &= mm
            Next
        End If
        ' The list box holds its own items, so the add and remove buttons can change them.
        For Each ma In Me.MailAttach
            ListBox1.Items.Add(ma)
        Next
        tbSubject.Text = Me.MailObject
        tbBody.Text = Me.MailBody
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' A recipient is required, while an empty subject or body only asks for confirmation.
        ' Answering No leaves every field unchanged.
        If tbA.Text.Trim = "" Then
            MsgBox("Devi specificare almeno un destinatario della mail.")
            Exit Sub
        End If
        If tbSubject.Text.Trim = "" Then
            If MsgBox("Attenzione non hai specificato alcun oggetto alla mail, continuo?", vbYesNo) = vbNo Then Exit Sub
        End If
        If tbBody.Text.Trim = "" Then
            If MsgBox("Attenzione la mail non ha nessun testo, continuo?", vbYesNo) = vbNo Then Exit Sub
        End If
        Me.sendm = True
        Me.MailFROM = Da.Text
        ' Spaces are kept, so "a; b" gives "a" and " b", and a trailing ";" adds an empty last
        ' entry.
        Me.MailTo = Split(tbA.Text, ";")
        Me.MailCC = Split(tbCC.Text, ";")
        Me.MailBCC = Split(tbBCC.Text, ";")
        Me.MailObject = tbSubject.Text
        Me.MailBody = tbBody.Text
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim filename As String
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            For Each filename In OpenFileDialog1.FileNames
                ' Paths already in the list are skipped, so picking the same file twice adds it
                ' once.
                If Not ListBox1.Items.Contains(filename) Then ListBox1.Items.Add(filename)
            Next
        End If
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If ListBox1.SelectedIndex = -1 Then Exit Sub
        ' Each removal shifts indices and changes SelectedIndices, so only the first selected
        ' index is removed per pass. Exit For leaves the enumeration before it goes stale, and the
        ' loop then rereads the selection.
        Do Until ListBox1.SelectedItems.Count = 0
            For Each i In ListBox1.SelectedIndices
                ListBox1.Items.RemoveAt(i)
                Exit For
            Next
        Loop
    End Sub

    Private Sub ListBox1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ListBox1.MouseDoubleClick
        If ListBox1.IndexFromPoint(e.Location) <> ListBox.NoMatches Then
            Try
                ' The listed path is opened with its associated application, and any failure is
                ' shown in a message box.
                Process.Start(ListBox1.Items(ListBox1.IndexFromPoint(e.Location)))
            Catch ex As Exception
                MsgBox(ex.Message.ToString)
            End Try
        End If
    End Sub

End Class
