Imports First.Commons.[Property].DynaAccessUtils

''' <summary>
''' The TEXTBOX field: TextBox1 shows the value bound through the form's fill collections (a
''' Boolean value shows CheckBox1 instead), writes what the user typed back to the bound record,
''' and forwards its events to MyParent as TextBox1.Name, an underscore and the upper-case event
''' name, with {sender, e}. QBEop holds the comparison of a query-by-example field.
''' </summary>
Public Class RTMTextBox
    Public IdObject As Integer = 0
    Public MyParent As Object
    Public Comment As String = ""
    ''' <summary>
    ''' 0 free text, 1 integer, 2 date, 3 decimal, 4 file, 5 directory (FieldAttributes.Contains).
    ''' </summary>
    Public __Contains As Integer = 0
    Public AutoRefreshText As Boolean = False
    ''' <summary>
    ''' The characters that may be typed, compared ignoring case; empty allows all.
    ''' </summary>
    Public AllowedChars As String = ""
    ''' <summary>
    ''' "min|max" for number fields; a number outside is not written to the record.
    ''' </summary>
    Public NumbLimits As String = ""
    Public NumbDecimal As Integer = 0
    Public NotEmpty As Boolean = False
    ''' <summary>
    ''' When True the record is written on every change of the text, not only when an event goes
    ''' to MyParent or the field is left.
    ''' </summary>
    Public RefreshFillOnKeyDown As Boolean = False
    ''' <summary>
    ''' The TEXT of the definition: the text shown until a bound value replaces it.
    ''' </summary>
    Public DefaultText As String = ""
    Public QbeAllowed As Boolean = False
    Public QbeField As String = ""
    Public Filter As String = ""
    Public InitialDirectory As String = ""

    Private QbeOn As Boolean = False
    Private IsBoolean As Boolean = False
    ''' <summary>
    ''' True once the user changed the value and it is not written to the record yet.
    ''' </summary>
    Private Editing As Boolean = False
    Private InRefresh As Boolean = False
    Private InStore As Boolean = False
    Private Blinks As Integer = 0

    Public Sub Initialize(ByVal myWidth As Integer, ByVal myHeight As Integer)
        TextBox1.AutoSize = False
        TextBox1.Top = 0
        TextBox1.Left = If(QbeOn, QBEop.Width, 0)
        TextBox1.Width = myWidth - TextBox1.Left
        TextBox1.Height = myHeight
        CheckBox1.Top = 0
        CheckBox1.Left = 0
        CheckBox1.Width = myWidth
        CheckBox1.Height = myHeight
        Me.Width = myWidth
        Me.Height = myHeight
    End Sub

    Private Sub RTMTextBox_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        MyParent = CObj(Me.ParentForm).MyParent
        InRefresh = True
        TextBox1.Text = DefaultText
        CheckBox1.Text = DefaultText
        InRefresh = False
        RefreshField()
    End Sub

    ''' <summary>
    ''' Focus goes to the inner control that takes the input.
    ''' </summary>
    Public Shadows Function Focus() As Boolean
        If IsBoolean Then Return CheckBox1.Focus()
        Return TextBox1.Focus()
    End Function

    Public Sub FocusField()
        Focus()
    End Sub

    Public Function IsQBE() As Boolean
        Return QbeOn
    End Function

    ''' <summary>
    ''' Switches query-by-example on or off: QBEop appears at the left with "=" selected and the
    ''' status bar's first label reads QBE.
    ''' </summary>
    Public Sub HideShowQbe()
        QbeOn = Not QbeOn
        QBEop.Visible = QbeOn
        If QbeOn Then QBEop.SelectedIndex = 0
        Initialize(Me.Width, Me.Height)
        SetStatus(0, If(QbeOn, "QBE", ""))
    End Sub

    Public Function InternalIsEmpty() As Boolean
        Return NotEmpty AndAlso Not IsBoolean AndAlso Trim(TextBox1.Text) = ""
    End Function

    ''' <summary>
    ''' Shows the bound value: dates in DATEFORMAT (DEFAULT_DATE or earlier as empty), decimals with
    ''' NumbDecimal digits. A read that fails leaves the field as it is.
    ''' </summary>
    Public Sub RefreshField()
        MyParent = CObj(Me.ParentForm).MyParent
        If InStore Then Exit Sub
        Dim nome As String = UCase(TextBox1.Name)
        Try
            If MyParent.MyParent.MyFillNameCollection.Contains(nome) Then
                Dim valore As Object = GetProperty(MyParent.MyParent.MyFillCollection(nome), MyParent.MyParent.MyFillNameCollection(nome))
                InRefresh = True
                If TypeOf valore Is Boolean Then
                    IsBoolean = True
                    CheckBox1.Visible = True
                    TextBox1.Visible = False
                    CheckBox1.Checked = CBool(valore)
                Else
                    Dim testo As String = ""
                    If TypeOf valore Is Date Then
                        If CDate(valore) > DEFAULT_DATE Then testo = Format(CDate(valore), DATEFORMAT)
                    ElseIf __Contains = 3 AndAlso IsNumeric(valore) Then
                        testo = CDec(valore).ToString("F" & NumbDecimal)
                    ElseIf Not IsNothing(valore) AndAlso Not IsDBNull(valore) Then
                        testo = CStr(valore)
                    End If
                    If TextBox1.Text <> testo Then TextBox1.Text = testo
                End If
                Editing = False
            End If
        Catch ex As Exception
        Finally
            InRefresh = False
        End Try
    End Sub

    ''' <summary>
    ''' Writes the value the user changed to the bound record. Empty text gives DEFAULT_DATE to a
    ''' date and 0 to a number; a value the record does not take, or a number outside NumbLimits,
    ''' beeps and is not written.
    ''' </summary>
    Private Sub StoreField()
        If InRefresh OrElse Not Editing Then Exit Sub
        Editing = False
        Dim nome As String = UCase(TextBox1.Name)
        If IsNothing(MyParent) OrElse Not MyParent.MyParent.MyFillNameCollection.Contains(nome) Then Exit Sub
        InStore = True
        Try
            Dim record As Object = MyParent.MyParent.MyFillCollection(nome)
            Dim campo As String = MyParent.MyParent.MyFillNameCollection(nome)
            Dim tipo As Type = GetPropertyType(record, campo)
            Dim valore As Object = TextBox1.Text
            If IsBoolean Then
                valore = CheckBox1.Checked
            ElseIf tipo Is GetType(Date) Then
                valore = verify_date(TextBox1.Text, 0, DATEFORMAT)
            ElseIf tipo.IsValueType AndAlso Trim(TextBox1.Text) = "" Then
                valore = 0
            End If
            Dim limiti() As String = Split(NumbLimits, "|")
            If (__Contains = 1 Or __Contains = 3) AndAlso UBound(limiti) = 1 AndAlso IsNumeric(valore) AndAlso
                (CDbl(valore) < Val(limiti(0)) Or CDbl(valore) > Val(limiti(1))) Then
                Beep()
            Else
                SetProperty(record, campo, valore)
            End If
        Catch ex As Exception
            Beep()
        Finally
            InStore = False
        End Try
    End Sub

    ''' <summary>
    ''' Hands an event to MyParent when it has the member; the record is written first, so the
    ''' handler reads what the user typed.
    ''' </summary>
    Private Sub Raise(ByVal evento As String, ByVal sender As Object, ByVal e As Object)
        If HasProperty(MyParent, TextBox1.Name & "_" & evento) Then
            StoreField()
            SetProperty(MyParent, TextBox1.Name & "_" & evento, New Object() {sender, e})
        End If
    End Sub

    ''' <summary>
    ''' Writes to a label of the form's status bar: 0 is LabelQbe, 1 is Comment.
    ''' </summary>
    Private Sub SetStatus(ByVal quale As Integer, ByVal testo As String)
        Dim barra As StatusStrip = TryCast(FindControl(Me.ParentForm, "StatusBar"), StatusStrip)
        If Not IsNothing(barra) AndAlso barra.Items.Count > quale Then barra.Items(quale).Text = testo
    End Sub

    Private Sub TextBox1_Enter(sender As Object, e As System.EventArgs) Handles TextBox1.Enter, CheckBox1.Enter
        SetStatus(1, Comment)
        Raise("ENTER", sender, e)
    End Sub

    ''' <summary>
    ''' The value is written and shown again in its format before LEAVE reaches MyParent.
    ''' </summary>
    Private Sub TextBox1_Leave(sender As Object, e As System.EventArgs) Handles TextBox1.Leave, CheckBox1.Leave
        StoreField()
        RefreshField()
        SetStatus(1, "")
        Raise("LEAVE", sender, e)
    End Sub

    Private Sub TextBox1_GotFocus(sender As Object, e As System.EventArgs) Handles TextBox1.GotFocus, CheckBox1.GotFocus
        Raise("GOTFOCUS", sender, e)
    End Sub

    Private Sub TextBox1_LostFocus(sender As Object, e As System.EventArgs) Handles TextBox1.LostFocus, CheckBox1.LostFocus
        Raise("LOSTFOCUS", sender, e)
    End Sub

    ''' <summary>
    ''' Enter and Escape also go to MyParent as RETURNKEY and ESCKEY, after KEYDOWN.
    ''' </summary>
    Private Sub TextBox1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown, CheckBox1.KeyDown
        Raise("KEYDOWN", sender, e)
        If e.KeyCode = Keys.Return Then Raise("RETURNKEY", sender, e)
        If e.KeyCode = Keys.Escape Then Raise("ESCKEY", sender, e)
    End Sub

    Private Sub TextBox1_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyUp, CheckBox1.KeyUp
        Raise("KEYUP", sender, e)
    End Sub

    ''' <summary>
    ''' A character missing from AllowedChars is dropped and not forwarded; control keys always
    ''' pass.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        If AllowedChars <> "" AndAlso Not Char.IsControl(e.KeyChar) AndAlso InStr(1, AllowedChars, e.KeyChar, CompareMethod.Text) = 0 Then
            e.Handled = True
            Exit Sub
        End If
        Raise("KEYPRESS", sender, e)
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As System.EventArgs) Handles TextBox1.TextChanged
        If Not InRefresh Then
            Editing = True
            If RefreshFillOnKeyDown Then StoreField()
        End If
        Raise("TEXTCHANGED", sender, e)
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If Not InRefresh Then
            Editing = True
            StoreField()
        End If
        Raise("CHECKEDCHANGED", sender, e)
    End Sub

    Private Sub TextBox1_Click(sender As Object, e As System.EventArgs) Handles TextBox1.Click, CheckBox1.Click
        Raise("CLICK", sender, e)
    End Sub

    ''' <summary>
    ''' On a FILE or DIRECTORY field a double-click picks the path with the file or folder dialog.
    ''' </summary>
    Private Sub TextBox1_DoubleClick(sender As Object, e As System.EventArgs) Handles TextBox1.DoubleClick
        If (__Contains = 4 Or __Contains = 5) AndAlso Not TextBox1.ReadOnly Then
            Dim dialogo As New IFiles
            dialogo.OpenDialog(If(__Contains = 5, IFiles.DialogFileTypes.Folder, IFiles.DialogFileTypes.OpenFile), InitialDirectory, TextBox1.Text, Filter)
            If dialogo.FileFolderName <> "" Then
                TextBox1.Text = dialogo.FileFolderName
                StoreField()
            End If
        End If
        Raise("DOUBLECLICK", sender, e)
    End Sub

    ''' <summary>
    ''' Started by the form check while the field is still in QBE: QBEop flashes three times.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick
        Blinks += 1
        QBEop.BackColor = If(Blinks Mod 2 = 1, Color.Red, SystemColors.Window)
        If Blinks >= 6 Then
            Blinks = 0
            Timer1.Enabled = False
        End If
    End Sub
End Class
