' Provides form-level helpers that find open forms and their controls by dotted name, and build a
' query-by-example WHERE fragment from the QBE text boxes on a form. They also restyle, refresh,
' validate and inspect forms, and register database connections. Most public methods take a form
' name, look it up in Application.OpenForms, and walk its top-level Panels and the first control
' of each TabControl page, passing each panel to a per-panel helper. GetQbePanel reads the
' database type string that AddRemoveDatabase stores under the uppercased database name.
' RefreshFormFields clears the Modified flags that IsFormModified later reads.
Imports First.Commons.[Property]
Partial Public Class ClsReflection
    ''' <summary>
    ''' Resolves "Form" to the open form itself and "Form.Control" to a control found by
    ''' ModGlobals.FindControl, comparing form names case-insensitively; any parts after the second
    ''' are ignored.
    ''' </summary>
    Public Function GetObject(ByVal Nome As String) As Object
        Dim result As Object = Nothing

        Dim parti() As String = Split(Nome, ".")
        Dim form1 As Form
        'se gia c'è il nome di un form sicuramente va cercato un oggetto nel form
        For Each form1 In Application.OpenForms
            ' A name with no dot has a single part, so UBound is 0 and the whole name is compared
            ' with the form name.
            If (UBound(parti) = 0) Then
                If UCase(Nome) = UCase(form1.Name) Then
                    result = form1
                    Return result
                End If
            Else
                If UCase(form1.Name) = UCase(parti(0)) Then
                    ' The result is returned as soon as the form matches, even if FindControl
                    ' finds nothing, so the warning below appears only when no open form has the
                    ' given name.
                    result = ModGlobals.FindControl(form1, parti(1))
                    Return result
                End If
            End If

        Next

        If IsNothing(result) Then MsgBox("Warning: Object '" & Nome & "' not found.", MsgBoxStyle.Exclamation)
        Return result
    End Function
    ''' <summary>
    ''' Works like GetObject, but the control part of the name is looked up as a screen's main
    ''' panel.
    ''' </summary>
    Public Function GetScreen(ByVal Nome As String) As Object
        Dim result As Object = Nothing
        Dim parti() As String = Split(Nome, ".")
        Dim form1 As Form
        'se gia c'è il nome di un form sicuramente va cercato un oggetto nel form
        For Each form1 In Application.OpenForms
            If (UBound(parti) = 0) Then
                If UCase(Nome) = UCase(form1.Name) Then
                    result = form1
                    Return result
                End If
            Else
                If UCase(form1.Name) = UCase(parti(0)) Then
                    ' Screens are looked up under their main-panel name, which is the screen name
                    ' with "__EVBEFEN_MainPanel__" in front.
                    result = ModGlobals.FindControl(form1, "__EVBEFEN_MainPanel__" & parti(1))
                    Return result
                End If
            End If

        Next
        If IsNothing(result) Then MsgBox("Warning: Object '" & Nome & "' not found.", MsgBoxStyle.Exclamation)
        Return result
    End Function
    ''' <summary>
    ''' Joins the conditions from every top-level Panel and from every tab page into one WHERE
    ''' fragment, adding a parameter to lCommand for each condition; a form that is not open yields
    ''' " 1=1 ".
    ''' </summary>
    Public Function GetQbe(ByVal formname As String, ByRef lCommand As Object, ByVal dbname As String) As String
        Dim strq As String = ""
        Dim f As Form = Application.OpenForms(formname)
        If IsNothing(f) Then
            strq = " 1=1 "
        Else

            For Each ctr As Object In f.Controls
                'se è un pannello
                ' Conditions from different panels and pages are joined with " And " as well.
                If TypeOf (ctr) Is Panel Then
                    Dim qp As String = Me.GetQbePanel(formname, DirectCast(ctr, Panel), lCommand, dbname)
                    ' For example, panel fragments "a = @F_x" and "b = @F_y" give " a = @F_x And b
                    ' = @F_y"; panels with no QBE field add nothing.
                    If qp <> "" Then strq = strq & IIf(strq = "", " ", " And ") & qp
                End If
                If TypeOf (ctr) Is TabControl Then
                    For Each tb As TabPage In DirectCast(ctr, TabControl).TabPages
                        ' Each tab page is expected to hold its Panel as its first control,
                        ' otherwise the DirectCast fails.
                        Dim qp As String = Me.GetQbePanel(formname, DirectCast(tb.Controls.Item(0), Panel), lCommand, dbname)
                        If qp <> "" Then strq = strq & IIf(strq = "", " ", " And ") & qp
                    Next
                End If
            Next
            ' With no QBE conditions the result is " 1=1 ", so the fragment can still follow a
            ' WHERE clause.
            If Trim(strq) = "" Then strq = " 1=1 "
        End If

        Return strq
    End Function
    ''' <summary>
    ''' Builds one condition per QBE text box that is a direct child of the panel, as quoted field,
    ''' selected operator item and placeholder, joined with " And ".
    ''' </summary>
    Public Function GetQbePanel(ByVal formname As String, ByVal Pannello As Panel, ByRef lcommand As Object, ByVal dbname As String) As String
        Dim ctr As Object
        Dim strq As String = ""
        '@ATTENZIONE NON SONO SICURO FUNZIONI CON LE POSTGRES
        Dim dbParts() As String
        ' The stored type string must split on "|" into at least two parts: the first names the
        ' database kind and the second selects the placeholder style.
        dbParts = Split(CollDatabasesRutimeType(UCase(dbname)), "|")
        For Each ctr In Pannello.Controls
            If TypeOf (ctr) Is RTMTextBox Then
                If DirectCast(ctr, RTMTextBox).IsQBE Then
                    If strq <> "" Then
                        strq = strq & " And "
                    End If
                    Select Case UCase(dbParts(0))
                        Case "MYSQL"
                            ' Unless the field already holds a backtick, each dot-separated part
                            ' is quoted, e.g. customers.name becomes `customers`.`name`.
                            If InStr(DirectCast(ctr, RTMTextBox).QbeField, "`") = 0 Then
                                strq = strq & "`" & DirectCast(ctr, RTMTextBox).QbeField.Replace(".", "`.`") & "` " & DirectCast(ctr, RTMTextBox).QBEop.Items.Item(DirectCast(ctr, RTMTextBox).QBEop.SelectedIndex)
                            Else
                                strq = strq & DirectCast(ctr, RTMTextBox).QbeField & " " & DirectCast(ctr, RTMTextBox).QBEop.Items.Item(DirectCast(ctr, RTMTextBox).QBEop.SelectedIndex)
                            End If
                        Case "POSTGRES"
                            ' Same rule as MySQL with double quotes, e.g. customers.name becomes
                            ' "customers"."name".
                            If InStr(DirectCast(ctr, RTMTextBox).QbeField, Chr(34)) = 0 Then
                                strq = strq & Chr(34) & DirectCast(ctr, RTMTextBox).QbeField.Replace(".", Chr(34) & "." & Chr(34)) & Chr(34) & " " & DirectCast(ctr, RTMTextBox).QBEop.Items.Item(DirectCast(ctr, RTMTextBox).QBEop.SelectedIndex)
                            Else
                                strq = strq & DirectCast(ctr, RTMTextBox).QbeField & " " & DirectCast(ctr, RTMTextBox).QBEop.Items.Item(DirectCast(ctr, RTMTextBox).QBEop.SelectedIndex)
                            End If
                        Case Else
                            strq = strq & DirectCast(ctr, RTMTextBox).QbeField & " " & DirectCast(ctr, RTMTextBox).QBEop.Items.Item(DirectCast(ctr, RTMTextBox).QBEop.SelectedIndex)
                    End Select
                    ' A second part of 2 uses positional "?" placeholders; otherwise the
                    ' placeholder is named "@" + form name + "_" + inner text box name.
                    If Val(dbParts(1)) = 2 Then 'compatibilita rtm5 
                        strq = strq & " ? "
                    Else
                        ' The parameter below is added in the same loop pass as its condition, so
                        ' with positional placeholders the parameters line up with the "?" marks
                        ' in order; its value is read from the grandparent's fill collections
                        ' under the uppercased text box name.
                        strq = strq & " @" & formname & "_" & DirectCast(ctr, RTMTextBox).TextBox1.Name
                    End If
                    'agginge il parametro
                    lcommand.Parameters.AddWithValue("@" & formname & "_" & DirectCast(ctr, RTMTextBox).TextBox1.Name, DynaAccessUtils.GetProperty(DirectCast(ctr, RTMTextBox).MyParent.MyParent.myFillCollection(UCase(DirectCast(ctr, RTMTextBox).TextBox1.Name)), DirectCast(ctr, RTMTextBox).MyParent.MyParent.MyFillNameCollection(UCase(DirectCast(ctr, RTMTextBox).TextBox1.Name))))

                End If
            End If
        Next

        Return strq
    End Function
    ''' <summary>
    ''' Records the uppercased style name in CurrentFormStyle and maps it to a style number: MODERN
    ''' is 1, MINIMAL is 2 with black back color and dark red fore color, and STANDARD or any other
    ''' name is 0; nothing changes if the form is not open.
    ''' </summary>
    Public Sub ChangeFormSyle(ByVal formname As String, ByVal NewStyle As String)
        Dim f As Form = Application.OpenForms(formname)
        If IsNothing(f) Then Exit Sub
        CurrentFormStyle = UCase(NewStyle)
        Dim tipoform As Integer = 0
        Select Case UCase(NewStyle)
            Case "MODERN"
                tipoform = 1
            Case "STANDARD"

            Case "MINIMAL"
                tipoform = 2
                f.BackColor = Color.Black
                f.ForeColor = Color.DarkRed
        End Select
        FormStyle(f.Controls, tipoform)
       

    End Sub

 
    ''' <summary>
    ''' Applies a style number to a control collection and recurses into containers, so nested
    ''' panels are styled too.
    ''' </summary>
    Public Sub FormStyle(ByVal controlli As Object, ByVal tipoform As Integer)
        Dim i As Object
        For Each i In controlli

            If TypeOf (i) Is Panel And Len(i.name) > i.name.StartsWith("__EVBEFEN_MainPanel__") Then

                Select Case tipoform
                    Case 2

                        i.height = i.height + 3
                End Select
            End If
            ' Data grids get a black background and a 3D border whatever the style number.
            If TypeOf (i) Is RTMDatagrid Then
                DirectCast(i, RTMDatagrid).DataGridView1.BackgroundColor = Color.Black
                DirectCast(i, RTMDatagrid).DataGridView1.BorderStyle = BorderStyle.Fixed3D
            End If
            ' Buttons change only under style 2 and are not descended into.
            If TypeOf (i) Is RTMButton Then
                Select Case tipoform
                    Case 2
                        DirectCast(i, RTMButton).SetColors("COLOR.BLACK")
                End Select
            Else
                ' Labels get white text under every style and then take the recursion branch below
                ' like other non-text-box controls.
                If TypeOf (i) Is RTMLabel Then
                    DirectCast(i, RTMLabel).ForeColor = Color.White
                End If
                If TypeOf (i) Is RTMTextBox Then
                    Select Case tipoform
                        Case 2

                        Case 1
                            ' Style 1 changes only text boxes whose inner box is visible, giving
                            ' the inner box a flat border and light gray back color, then calling
                            ' Initialize with the control's current size.
                            If DirectCast(i, RTMTextBox).TextBox1.Visible Then
                                With DirectCast(i, RTMTextBox)

                                    With .TextBox1

                                        .BorderStyle = BorderStyle.FixedSingle
                                        .BackColor = Color.LightGray

                                    End With
                                    .Initialize(.Width, .Height)
                                End With
                            End If


                        ' Style 2 is handled above, so this branch covers style 0 and sets the
                        ' outer control's border and back color instead of the inner box's.
                        Case Else
                            If DirectCast(i, RTMTextBox).TextBox1.Visible Then
                                With DirectCast(i, RTMTextBox)
                                    .BorderStyle = BorderStyle.Fixed3D
                                    .BackColor = Color.White

                                End With
                            End If
                    End Select
                Else
                    ' Every other control with children is styled recursively; any error is shown
                    ' in a message box and the loop goes on.
                    Try
                        If i.controls.Count > 0 Then FormStyle(i.Controls, tipoform)
                    Catch ex As Exception
                        MsgBox(ex.Message.ToString)
                    End Try
                End If
            End If
        Next i

    End Sub
    ''' <summary>
    ''' Passes each top-level Panel and the first control of each tab page to RefreshFormFields;
    ''' stay and noreset are passed through unchanged.
    ''' </summary>
    Public Sub RefreshForm(ByVal formname As String, Optional ByVal stay As Integer = 0, Optional ByVal noreset As Integer = 0)
        Dim f As Form = Application.OpenForms(formname)

        If Not IsNothing(f) Then
            For Each ctr As Object In f.Controls
                'se è un pannello
                If TypeOf (ctr) Is Panel Then
                    RefreshFormFields(formname, ctr, stay, noreset)
                End If
                If TypeOf (ctr) Is TabControl Then
                    ' The internal MDI tab control may wrap another tab control as its first
                    ' child; in that case the inner one's pages are refreshed, and an error
                    ' reaching the child is ignored.
                    If ctr.name = "__EvbefenMDIInternal" Then
                        Try
                            If TypeOf (ctr.controls(0)) Is TabControl Then
                                ctr = ctr.controls(0)
                            End If
                        Catch ex As Exception

                        End Try
                    End If

                    For Each tb As TabPage In DirectCast(ctr, TabControl).TabPages

                        RefreshFormFields(formname, tb.Controls(0), stay, noreset)
                    Next
                End If

            Next
        End If

    End Sub
    ''' <summary>
    ''' noreset 0 toggles QBE boxes through HideShowQbe, noreset 2 refreshes text boxes, switches
    ''' and images, and with stay 0 the first tab-stop text box gets focus.
    ''' </summary>
    Public Sub RefreshFormFields(ByVal formname As String, ByVal pannello As Object, ByVal stay As Integer, ByVal noreset As Integer)
        Dim tb As RTMTextBox = Nothing
        For Each ctrl As Object In pannello.Controls


            If TypeOf (ctrl) Is RTMTextBox Then
                If DirectCast(ctrl, RTMTextBox).IsQBE And noreset = 0 Then DirectCast(ctrl, RTMTextBox).HideShowQbe()
                If noreset = 2 Then DirectCast(ctrl, RTMTextBox).RefreshField()
                ' Only the first text box that takes a tab stop is kept, so it is the one focused
                ' at the end.
                If IsNothing(tb) AndAlso DirectCast(ctrl, RTMTextBox).TabStop Then tb = DirectCast(ctrl, RTMTextBox)
                ' Every text box is marked unmodified, so IsFormModified reports False right after
                ' a refresh.
                DirectCast(ctrl, RTMTextBox).TextBox1.Modified = False
            ElseIf (TypeOf (ctrl) Is RTMSwitch) And noreset = 2 Then
                DirectCast(ctrl, RTMSwitch).RefreshField()
            ElseIf (TypeOf (ctrl) Is RTMImage) And noreset = 2 Then
                DirectCast(ctrl, RTMImage).RefreshField()
            Else
                ' Other controls are refreshed through late binding only when they expose a true
                ' AutoRefreshText, and errors from RefreshField are ignored.
                If DynaAccessUtils.HasProperty(ctrl, "AutoRefreshText") Then
                    If CBool(DynaAccessUtils.GetProperty(ctrl, "AutoRefreshText")) Then
                        Try
                            ctrl.RefreshField()
                        Catch
                        End Try
                    End If
                End If
            End If
        Next
        If Not IsNothing(tb) And stay = 0 Then tb.Focus()
    End Sub
    ''' <summary>
    ''' Validates each top-level Panel and each tab page in order and stops at the first invalid
    ''' one; a form that is not open, or one with no panel or tab control, returns False.
    ''' </summary>
    Public Function IsFormValid(ByVal formname As String) As Boolean
        Dim valid As Boolean = False
        Dim f As Form = Application.OpenForms(formname)
        If IsNothing(f) Then
            valid = False
            Exit Function
        End If

        For Each ctr As Object In f.Controls
            'se è un pannello
            If TypeOf (ctr) Is Panel Then
                valid = Me.IsValidFields(formname, ctr)
                If Not valid Then Exit For
            End If
            If TypeOf (ctr) Is TabControl Then
                Dim activetab As TabPage = CType(ctr, TabControl).SelectedTab
                For Each tb As TabPage In DirectCast(ctr, TabControl).TabPages
                    ' Each page is selected before validation so the focus that IsValidFields sets
                    ' lands on a visible page; the page that was active before is restored in
                    ' every case except an invalid top-level panel.
                    CType(ctr, TabControl).SelectedTab = tb
                    valid = Me.IsValidFields(formname, tb.Controls(0))
                    If Not valid Then
                        CType(ctr, TabControl).SelectedTab = activetab
                        valid = False
                        Exit Function
                    End If
                Next
                CType(ctr, TabControl).SelectedTab = activetab
            End If
        Next
        Return valid
    End Function
    ''' <summary>
    ''' A text box fails when it is empty or still in QBE mode; the scan does not stop at the first
    ''' failure, so every failing text box is handled.
    ''' </summary>
    Public Function IsValidFields(ByVal formname As String, ByVal pannello As Object) As Boolean
        Dim valid As Boolean = True
        Dim tb As RTMTextBox
        For Each ctrl As Object In pannello.Controls

            'questi non contollano i timer se non necessario
            If TypeOf (ctrl) Is RTMTextBox AndAlso (DirectCast(ctrl, RTMTextBox).InternalIsEmpty() Or DirectCast(ctrl, RTMTextBox).IsQBE()) Then
                ' QBE boxes have their timer started on each validation that reaches them.
                If DirectCast(ctrl, RTMTextBox).IsQBE Then DirectCast(ctrl, RTMTextBox).Timer1.Enabled = True
                tb = CType(ctrl, RTMTextBox)
                If Not IsNothing(tb) AndAlso DirectCast(ctrl, RTMTextBox).TabStop Then
                    ' Focus goes only to the first failing tab-stop box, because valid turns False
                    ' after it.
                    If valid Then DirectCast(ctrl, RTMTextBox).Focus()
                End If
                
                valid = False
            End If

        Next
        Return valid
    End Function
    ''' <summary>
    ''' Returns True as soon as any top-level panel or tab page holds a QBE text box; a form that is
    ''' not open returns False.
    ''' </summary>
    Public Function IsQBE(ByVal formname As String) As Boolean
        Dim qbeFound As Boolean = False
        Dim f As Form = Application.OpenForms(formname)
        If IsNothing(f) Then
            qbeFound = False
            Exit Function
        End If

        For Each ctr As Object In f.Controls
            'se è un pannello
            If TypeOf (ctr) Is Panel Then
                ' OrElse skips the panel scan once a QBE box has been found.
                qbeFound = qbeFound OrElse Me.IsQBEFields(formname, ctr)
            End If
            If TypeOf (ctr) Is TabControl Then
                For Each tb As TabPage In DirectCast(ctr, TabControl).TabPages
                    qbeFound = qbeFound OrElse Me.IsQBEFields(formname, tb.Controls(0))
                    If qbeFound Then Exit For
                Next
            End If
        Next
        Return qbeFound
    End Function
    ''' <summary>
    ''' Scans every direct child of the panel, without stopping early.
    ''' </summary>
    Public Function IsQBEFields(ByVal formname As String, ByVal pannello As Object) As Boolean
        Dim qbeFound As Boolean = False
        For Each ctrl As Object In pannello.Controls
            If TypeOf (ctrl) Is RTMTextBox AndAlso DirectCast(ctrl, RTMTextBox).IsQBE() Then
                qbeFound = True
            End If
        Next
        Return qbeFound
    End Function
    ''' <summary>
    ''' Returns True if any text box on a top-level panel or tab page has its Modified flag set; a
    ''' form that is not open returns False.
    ''' </summary>
    Public Function IsFormModified(ByVal formname As String) As Boolean
        Dim valid As Boolean = False
        Dim f As Form = Application.OpenForms(formname)
        If IsNothing(f) Then
            valid = False
            Exit Function
        End If

        For Each ctr As Object In f.Controls
            'se è un pannello
            If TypeOf (ctr) Is Panel Then
                ' Panels do not end the search early; only the tab loop returns at once.
                valid = valid OrElse Me.IsModifiedFields(formname, ctr)
            End If
            If TypeOf (ctr) Is TabControl Then
                Dim activetab As TabPage = CType(ctr, TabControl).SelectedTab
                For Each tb As TabPage In DirectCast(ctr, TabControl).TabPages
                    CType(ctr, TabControl).SelectedTab = tb
                    valid = valid OrElse Me.IsModifiedFields(formname, tb.Controls(0))
                    ' The first edited page ends the search: the form is modified.
                    If valid Then
                        CType(ctr, TabControl).SelectedTab = activetab
                        Return True
                    End If
                Next
                CType(ctr, TabControl).SelectedTab = activetab
            End If
        Next
        Return valid
    End Function
    ''' <summary>
    ''' Stops at the first direct child text box whose inner box is marked modified.
    ''' </summary>
    Public Function IsModifiedFields(ByVal formname As String, ByVal pannello As Object) As Boolean
        Dim modified As Boolean = False
        For Each ctrl As Object In pannello.Controls

            If TypeOf (ctrl) Is RTMTextBox AndAlso DirectCast(ctrl, RTMTextBox).TextBox1.Modified Then
                modified = True
                Exit For
            End If

        Next
        Return modified
    End Function
    ''' <summary>
    ''' Picks the element at the 1-based CurrentTextPointer, clamped to at least 1 and at most the
    ''' array length; e.g. with three items a pointer of 5 returns the third and a pointer of 0 the
    ''' first, while a non-array or Nothing gives "".
    ''' </summary>
    Public Function AutoText(ByVal collez As Object) As String
        Dim str As String = ""
        Dim i As Integer = CurrentTextPointer
        If i < 1 Then i = 1
        If IsNothing(collez) Then Return str
        If TypeOf (collez) Is Array Then
            If i > (UBound(collez, 1) + 1) Then i = (UBound(collez, 1) + 1)
            str = collez(i - 1)
        End If
        Return str
    End Function
    ''' <summary>
    ''' Stores the connection string and type string under the same uppercased name in two parallel
    ''' collections, so a later GetQbePanel call can find the type.
    ''' </summary>
    Public Sub AddRemoveDatabase(ByVal nomedb As String, ByVal stringaconn As String, ByVal dbtype As String)
        nomedb = UCase(nomedb)

        ' An existing entry is removed from both collections first, so re-registering a name
        ' replaces it instead of failing on a duplicate key.
        If CollDatabasesRutime.Contains(UCase(nomedb)) Then
            CollDatabasesRutime.Remove(UCase(nomedb))
            CollDatabasesRutimeType.Remove(UCase(nomedb))
        End If
        CollDatabasesRutime.Add(stringaconn, UCase(nomedb), Nothing, Nothing)
        CollDatabasesRutimeType.Add(dbtype, UCase(nomedb), Nothing, Nothing)
    End Sub


End Class
