' Loads one employee's record into this form and keeps its typed and looked-up fields in step with
' the database. AsignarDataBinds and AsignarDataBindsBuscar fetch the record into dtDescripcion,
' bind each control to one of its columns, copy a summary into Panel6's labels, and then call
' LimpiarDatabinds and CargarHijos. The KeyPress and KeyDown handlers drop characters missing from
' StringCadena, move focus on Enter or the arrow keys, and on "*" open a search. Each lookup field
' keeps the row's code in Tag, the visible number in Text and the description in a label. Tabla
' names that label, table and those columns for Codigo_KeyPress and Codigo_Validated, which
' resolve a number through funcion or through LeerFila.
Imports System.Data.SqlClient

Partial Public Class Empleado
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fetches the record of the employee that dtCodigo's current row points at. The code is bound
    ''' into TextBox1.Tag first because the fetch reads it back from there through Val.
    ''' </summary>
    Private Sub AsignarDataBinds()

        LimpiarDatabinds()

        ' A binding whose source is a DataTable follows that table's current row in the form's
        ' BindingContext, so the Tag holds CODEMPLEADO of whichever dtCodigo row is current.
        TextBox1.DataBindings.Add(New Binding("Tag", dtCodigo, "CODEMPLEADO"))

        ' The old table is emptied of rows before dtDescripcion is replaced by the table the fetch
        ' returns.
        dtDescripcion.Rows.Clear()

        ' This table is the source of every binding below, and each binding shows its current row,
        ' which is the first row after a fresh fetch.
        dtDescripcion = sentEmpleado.DsRecorrerDescripcion(Val(TextBox1.Tag))

        ' para cuando esta en nuevo el dataSet esta en cero y tira error
        If Not TextBox1.Tag = 0 Then

            ' Text shows NUMEMPLEADO, the number the user types, while Tag keeps the internal
            ' CODEMPLEADO bound above.
            TextBox1.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMEMPLEADO"))

            TextBox2.DataBindings.Add(New Binding("Text", dtDescripcion, "NOMBRE"))

            TextBox3.DataBindings.Add(New Binding("Text", dtDescripcion, "APELLIDO"))

            TextBox19.DataBindings.Add(New Binding("Text", dtDescripcion, "OBSERVACION"))

            Try
                ' The photo's bytes reach PictureBox1.Tag through this binding and are read
                ' straight back into datos. Any exception in the block, such as one from a FOTO
                ' that cannot be read as an image, ends in the catch.
                PictureBox1.DataBindings.Add(New Binding("Tag", dtDescripcion, "FOTO"))
                ' The image shown before is disposed before a new one replaces it, so its
                ' resources are freed each time a record loads.
                If PictureBox1.Image Is Nothing = False Then
                    PictureBox1.Image.Dispose()
                End If

                datos = PictureBox1.Tag
                ' The stream stays in MemoryFile rather than being closed, because an Image made
                ' by Image.FromStream needs its stream open for as long as the image lives.
                MemoryFile = New System.IO.MemoryStream(datos)
                PictureBox1.Image = Image.FromStream(MemoryFile)
            Catch ex As Exception
                ' Clearing the image here also drops an image already disposed above, so the box
                ' never keeps a disposed one.
                PictureBox1.Image = Nothing
            End Try

            TextBox4.DataBindings.Add(New Binding("Text", dtDescripcion, "DNI"))

            TextBox5.DataBindings.Add(New Binding("Text", dtDescripcion, "TELEFONO"))

            TextBox6.DataBindings.Add(New Binding("Text", dtDescripcion, "CELULAR"))

            TextBox25.DataBindings.Add(New Binding("Text", dtDescripcion, "DIRECCION"))

            ' Each lookup field gets the same three bindings: Tag from the COD column, Text from
            ' the NUM column and a label from the DES column. These are the same columns and label
            ' that Tabla names for the field.
            TextBox7.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODCIVIL"))

            TextBox7.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMCIVIL"))

            Label8.DataBindings.Add(New Binding("Text", dtDescripcion, "DESCIVIL"))

            TextBox8.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODNACIONALIDAD"))

            TextBox8.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMNACIONALIDAD"))

            Label10.DataBindings.Add(New Binding("Text", dtDescripcion, "DESNACIONALIDAD"))

            TextBox9.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODSEXO"))

            TextBox9.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMSEXO"))

            Label12.DataBindings.Add(New Binding("Text", dtDescripcion, "DESSEXO"))

            TextBox10.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODNIVEL"))

            TextBox10.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMNIVEL"))

            Label14.DataBindings.Add(New Binding("Text", dtDescripcion, "DESNIVEL"))

            TextBox11.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODPROFESION"))

            TextBox11.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMPROFESION"))

            Label16.DataBindings.Add(New Binding("Text", dtDescripcion, "DESPROFESION"))

            Fecha1.DataBindings.Add(New Binding("Text", dtDescripcion, "FECHANACIMIENTO"))

            Fecha2.DataBindings.Add(New Binding("Text", dtDescripcion, "FECHAINGRESO"))

            Fecha3.DataBindings.Add(New Binding("Text", dtDescripcion, "FECHASALIDA"))

            Fecha4.DataBindings.Add(New Binding("Text", dtDescripcion, "FECHAINGRESOIPS"))

            TextBox12.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODDEPARTAMENTO"))

            TextBox12.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMDEPARTAMENTO"))

            Label21.DataBindings.Add(New Binding("Text", dtDescripcion, "DESDEPARTAMENTO"))

            TextBox13.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODDIVISION"))

            TextBox13.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMDIVISION"))

            Label23.DataBindings.Add(New Binding("Text", dtDescripcion, "DESDIVISION"))

            TextBox15.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODCARGO"))

            TextBox15.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMCARGO"))

            Label29.DataBindings.Add(New Binding("Text", dtDescripcion, "DESCARGO"))

            TextBox16.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODCATEGORIA"))

            TextBox16.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMCATEGORIA"))

            Label31.DataBindings.Add(New Binding("Text", dtDescripcion, "DESCATEGORIA"))

            TextBox17.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODTIPOSALARIO"))

            TextBox17.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMTIPOSALARIO"))

            Label34.DataBindings.Add(New Binding("Text", dtDescripcion, "DESTIPOSALARIO"))

            TextBox18.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODLIQUIDACION"))

            TextBox18.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMLIQUIDACION"))

            Label36.DataBindings.Add(New Binding("Text", dtDescripcion, "DESLIQUIDACION"))

            TextBox20.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODCLIENTE"))

            TextBox20.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMCLIENTE"))

            ' The label binds the CLIENTE column, while a search or validation of TextBox20 fills
            ' the same label from Tabla's expression built from APELLIDO and NOMBRE.
            Label40.DataBindings.Add(New Binding("Text", dtDescripcion, "CLIENTE"))

            TextBox21.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODCOBRADOR"))

            TextBox21.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMCOBRADOR"))

            Label42.DataBindings.Add(New Binding("Text", dtDescripcion, "DESCOBRADOR"))

            TextBox26.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODVENDEDOR"))

            TextBox26.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMVENDEDOR"))

            Label73.DataBindings.Add(New Binding("Text", dtDescripcion, "DESVENDEDOR"))

            TextBox14.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMEROIPS"))
            TextBox22.DataBindings.Add(New Binding("Text", dtDescripcion, "CANTIDADHIJOS"))
            ' Checked is bound directly, so BONIFICACION has to convert to a Boolean for the box
            ' to show it.
            FlatCheckBox1.DataBindings.Add(New Binding("Checked", dtDescripcion, "BONIFICACION"))

            Panel6.Visible = True

            ' The summary copies are taken while the bindings above are still in place, so they
            ' show the fetched row. The dates come through Fecha1.FechaCadena and
            ' Fecha2.FechaCadena, not through Text.
            Label51.Text = TextBox4.Text
            Label53.Text = Fecha1.FechaCadena
            Label55.Text = Fecha2.FechaCadena
            Label57.Text = Label8.Text
            Label59.Text = Label10.Text
            Label61.Text = Label12.Text
            Label63.Text = Label16.Text
            Label65.Text = Label21.Text
            Label67.Text = Label23.Text
            Label69.Text = Label29.Text
            ' Val turns the child count into a number, so a blank count shows "0" and "3" shows
            ' "3".
            Label71.Text = Val(TextBox22.Text)

        End If

        ' LimpiarDatabinds runs again only after the summary has been copied, and CargarHijos
        ' follows on both paths, including a Tag of 0.
        LimpiarDatabinds()
        CargarHijos()
    End Sub

    ''' <summary>
    ''' Works like AsignarDataBinds but fetches by parametro instead of by dtCodigo's current row.
    ''' TextBox1.Tag is not bound here, so the guard below tests whatever Tag the field already
    ''' holds.
    ''' </summary>
    Private Sub AsignarDataBindsBuscar(ByVal parametro As Long)

        LimpiarDatabinds()

        dtDescripcion.Rows.Clear()

        dtDescripcion = sentEmpleado.DsRecorrerDescripcion(parametro)

        ' para cuando esta en nuevo el dataSet esta en cero y tira error
        If Not TextBox1.Tag = 0 Then

            ' Here TextBox1 gets only its Text binding, the employee number; its Tag keeps its
            ' earlier value.
            TextBox1.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMEMPLEADO"))

            TextBox2.DataBindings.Add(New Binding("Text", dtDescripcion, "NOMBRE"))

            TextBox3.DataBindings.Add(New Binding("Text", dtDescripcion, "APELLIDO"))

            TextBox19.DataBindings.Add(New Binding("Text", dtDescripcion, "OBSERVACION"))


            Try
                PictureBox1.DataBindings.Add(New Binding("Tag", dtDescripcion, "FOTO"))
                If PictureBox1.Image Is Nothing = False Then
                    PictureBox1.Image.Dispose()
                End If

                datos = PictureBox1.Tag
                MemoryFile = New System.IO.MemoryStream(datos)
                PictureBox1.Image = Image.FromStream(MemoryFile)
            Catch ex As Exception
                PictureBox1.Image = Nothing
            End Try

            TextBox4.DataBindings.Add(New Binding("Text", dtDescripcion, "DNI"))

            TextBox5.DataBindings.Add(New Binding("Text", dtDescripcion, "TELEFONO"))

            TextBox6.DataBindings.Add(New Binding("Text", dtDescripcion, "CELULAR"))

            TextBox25.DataBindings.Add(New Binding("Text", dtDescripcion, "DIRECCION"))

            TextBox7.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODCIVIL"))

            TextBox7.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMCIVIL"))

            Label8.DataBindings.Add(New Binding("Text", dtDescripcion, "DESCIVIL"))

            TextBox8.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODNACIONALIDAD"))

            TextBox8.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMNACIONALIDAD"))

            Label10.DataBindings.Add(New Binding("Text", dtDescripcion, "DESNACIONALIDAD"))

            TextBox9.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODSEXO"))

            TextBox9.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMSEXO"))

            Label12.DataBindings.Add(New Binding("Text", dtDescripcion, "DESSEXO"))

            TextBox10.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODNIVEL"))

            TextBox10.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMNIVEL"))

            Label14.DataBindings.Add(New Binding("Text", dtDescripcion, "DESNIVEL"))

            TextBox11.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODPROFESION"))

            TextBox11.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMPROFESION"))

            Label16.DataBindings.Add(New Binding("Text", dtDescripcion, "DESPROFESION"))

            Fecha1.DataBindings.Add(New Binding("Text", dtDescripcion, "FECHANACIMIENTO"))

            Fecha2.DataBindings.Add(New Binding("Text", dtDescripcion, "FECHAINGRESO"))

            Fecha3.DataBindings.Add(New Binding("Text", dtDescripcion, "FECHASALIDA"))

            Fecha4.DataBindings.Add(New Binding("Text", dtDescripcion, "FECHAINGRESOIPS"))

            TextBox12.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODDEPARTAMENTO"))

            TextBox12.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMDEPARTAMENTO"))

            Label21.DataBindings.Add(New Binding("Text", dtDescripcion, "DESDEPARTAMENTO"))

            TextBox13.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODDIVISION"))

            TextBox13.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMDIVISION"))

            Label23.DataBindings.Add(New Binding("Text", dtDescripcion, "DESDIVISION"))

            TextBox15.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODCARGO"))

            TextBox15.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMCARGO"))

            Label29.DataBindings.Add(New Binding("Text", dtDescripcion, "DESCARGO"))

            TextBox16.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODCATEGORIA"))

            TextBox16.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMCATEGORIA"))

            Label31.DataBindings.Add(New Binding("Text", dtDescripcion, "DESCATEGORIA"))

            TextBox17.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODTIPOSALARIO"))

            TextBox17.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMTIPOSALARIO"))

            Label34.DataBindings.Add(New Binding("Text", dtDescripcion, "DESTIPOSALARIO"))

            TextBox18.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODLIQUIDACION"))

            TextBox18.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMLIQUIDACION"))

            Label36.DataBindings.Add(New Binding("Text", dtDescripcion, "DESLIQUIDACION"))

            TextBox20.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODCLIENTE"))

            TextBox20.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMCLIENTE"))

            Label40.DataBindings.Add(New Binding("Text", dtDescripcion, "CLIENTE"))

            TextBox21.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODCOBRADOR"))

            TextBox21.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMCOBRADOR"))

            Label42.DataBindings.Add(New Binding("Text", dtDescripcion, "DESCOBRADOR"))

            TextBox26.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODVENDEDOR"))

            TextBox26.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMVENDEDOR"))

            Label73.DataBindings.Add(New Binding("Text", dtDescripcion, "DESVENDEDOR"))

            TextBox14.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMEROIPS"))
            TextBox22.DataBindings.Add(New Binding("Text", dtDescripcion, "CANTIDADHIJOS"))

            FlatCheckBox1.DataBindings.Add(New Binding("Checked", dtDescripcion, "BONIFICACION"))

            Panel6.Visible = True

            Label51.Text = TextBox4.Text
            Label53.Text = Fecha1.FechaCadena
            Label55.Text = Fecha2.FechaCadena
            Label57.Text = Label8.Text
            Label59.Text = Label10.Text
            Label61.Text = Label12.Text
            Label63.Text = Label16.Text
            Label65.Text = Label21.Text
            Label67.Text = Label23.Text
            Label69.Text = Label29.Text
            Label71.Text = Val(TextBox22.Text)

        End If

        ' The order is the same as in AsignarDataBinds: copy the summary, clear the bindings, then
        ' load the children.
        LimpiarDatabinds()
        CargarHijos()

    End Sub

    ''' <summary>
    ''' Shows Panel5 and puts the caret in TextBox24, whose Enter and arrow keys then move among the
    ''' controls of its parent.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Panel5.Visible = True
        TextBox24.Focus()
    End Sub

    ''' <summary>
    ''' StringCadena lists the characters allowed. Any other character is swallowed by setting
    ''' Handled. Enter moves on only if Chr(13) is itself in StringCadena, because the Else branch
    ''' runs only for allowed characters.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Asc gives the character's code as a Short; 13 is Enter.
        Dim nTecla As Short = Asc(e.KeyChar)

        If InStr(StringCadena, Chr(nTecla)) = 0 Then
            nTecla = 0
        Else
            If nTecla = 13 Then TextBox2.Focus()
        End If

        If nTecla = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' The same filter; Enter chains TextBox2 to TextBox3.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim nTecla As Short = Asc(e.KeyChar)

        If InStr(StringCadena, Chr(nTecla)) = 0 Then
            nTecla = 0
        Else
            If nTecla = 13 Then TextBox3.Focus()
        End If

        If nTecla = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' The same filter; Enter chains TextBox3 to TextBox19.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim nTecla As Short = Asc(e.KeyChar)

        If InStr(StringCadena, Chr(nTecla)) = 0 Then
            nTecla = 0
        Else
            If nTecla = 13 Then TextBox19.Focus()
        End If

        If nTecla = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' The same filter; here Enter also leaves the first group of fields.
    ''' </summary>
    Private Sub TextBox19_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox19.KeyPress
        Dim nTecla As Short = Asc(e.KeyChar)

        If InStr(StringCadena, Chr(nTecla)) = 0 Then
            nTecla = 0
        Else
            If nTecla = 13 Then
                ' Of Panel0 to Panel4, only Panel1 is left visible, and the caret goes to its
                ' first field, TextBox4.
                Panel0.Visible = False
                Panel1.Visible = True
                Panel2.Visible = False
                Panel3.Visible = False
                Panel4.Visible = False
                TextBox4.Focus()
                ' Zeroing nTecla marks Enter as handled, so the key is not passed on to TextBox19
                ' after focus has moved away.
                nTecla = 0
            End If
        End If

        If nTecla = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' The same filter; Enter chains TextBox4 to TextBox5.
    ''' </summary>
    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        Dim nTecla As Short = Asc(e.KeyChar)

        If InStr(StringCadena, Chr(nTecla)) = 0 Then
            nTecla = 0
        Else
            If nTecla = 13 Then TextBox5.Focus()
        End If

        If nTecla = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Enter chains Fecha1 to Fecha2.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim nTecla As Short = Asc(e.KeyChar)

        If InStr(StringCadena, Chr(nTecla)) = 0 Then
            nTecla = 0
        Else
            If nTecla = 13 Then Fecha2.Focus()
            ' Code 42 is "*", which shows Fecha1.Mensaje through Mensaje. nTecla stays 42, so
            ' Handled is not set and the character still reaches the control.
            If nTecla = 42 Then Call Mensaje(Fecha1.Mensaje)
        End If

        If nTecla = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' The same filter; Enter chains TextBox5 to TextBox6.
    ''' </summary>
    Private Sub TextBox5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox5.KeyPress
        Dim nTecla As Short = Asc(e.KeyChar)

        If InStr(StringCadena, Chr(nTecla)) = 0 Then
            nTecla = 0
        Else
            If nTecla = 13 Then TextBox6.Focus()
        End If

        If nTecla = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Works like Fecha1_KeyPress: Enter goes to Fecha3 and "*" shows Fecha2.Mensaje without
    ''' swallowing the key.
    ''' </summary>
    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim nTecla As Short = Asc(e.KeyChar)

        If InStr(StringCadena, Chr(nTecla)) = 0 Then
            nTecla = 0
        Else
            If nTecla = 13 Then Fecha3.Focus()
            If nTecla = 42 Then Call Mensaje(Fecha2.Mensaje)
        End If

        If nTecla = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Enter moves to the next field of the same panel; Fecha3 and Fecha4 show their message on "*".
    ''' </summary>
    Private Sub Campo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox24.KeyPress, TextBox25.KeyPress, Fecha3.KeyPress, Fecha4.KeyPress, Fecha5.KeyPress
        ' sender is an Object, so Parent and SelectNextControl are late-bound calls.
        Dim nTecla As Short = Asc(e.KeyChar)

        If InStr(StringCadena, Chr(nTecla)) = 0 Then
            nTecla = 0
        Else
            ' The arguments are forward, tab stops only, no nested containers and wrap. Enter goes
            ' to the next tab stop among the parent's direct children and wraps from the last one
            ' to the first.
            If nTecla = 13 Then sender.Parent.SelectNextControl(sender, True, True, False, True)
            ' The TypeOf test keeps the late-bound Mensaje call away from senders that are not
            ' Fecha controls, namely TextBox24 and TextBox25.
            If nTecla = 42 And TypeOf sender Is Fecha Then Mensaje(sender.Mensaje)
        End If

        If nTecla = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Up and Down move to the previous and the next field of the same panel.
    ''' </summary>
    Private Sub Campo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown, TextBox19.KeyDown, TextBox20.KeyDown, TextBox21.KeyDown, _
            TextBox23.KeyDown, TextBox24.KeyDown, TextBox25.KeyDown, TextBox26.KeyDown, Fecha1.KeyDown, Fecha2.KeyDown, Fecha3.KeyDown, Fecha4.KeyDown, Fecha5.KeyDown
        ' The arguments match Campo_KeyPress except for direction. Up passes forward as False and
        ' also wraps, so Up on the first field goes to the last one.
        Select Case e.KeyCode
            Case Keys.Up
                sender.Parent.SelectNextControl(sender, False, True, False, True)
                ' Marking the arrow key handled keeps the control's own handling of that key from
                ' running after focus has moved.
                e.Handled = True
            Case Keys.Down
                sender.Parent.SelectNextControl(sender, True, True, False, True)
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' A new employee's code must not be in use in the company yet.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        ' The check runs only when cmdGrabar is enabled, its caption is exactly "&Grabar"
        ' (mnemonic ampersand included) and the number is not blank.
        If cmdGrabar.Enabled And cmdGrabar.Text = "&Grabar" And TextBox1.Text.Trim <> "" Then
            ' Validar_Tabla gets the code column, the table, the number column, the typed number
            ' and EmpCodigo. Any non-zero result is taken as a clash. Since Validated fires after
            ' focus has left, Focus() brings the user back to the field.
            If funcion.Validar_Tabla("CODEMPLEADO", "EMPLEADO", "NUMEMPLEADO", TextBox1.Text.Trim, EmpCodigo) <> 0 Then
                Mensaje("Ya existe un empleado con este código")
                TextBox1.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each lookup field: the label of its description, its table, its code, description and
    ''' number columns, and the condition of Buscar_Tabla. Only Cliente, Cobrador and Vendedor
    ''' belong to a company; the other tables have no CODEMPRESA, so their condition (which ends
    ''' where the company's code follows) holds for every company.
    ''' </summary>
    Private Function Tabla(ByVal campo As Object) As Object()
        ' The layout by index is 0 label, 1 table, 2 code column, 3 description column, 4 number
        ' column, 5 condition. Codigo_Validated treats a table as company-bound only when index 5
        ' is exactly "CODEMPRESA = ".
        If campo Is TextBox7 Then Return New Object() {Label8, "ESTADOCIVIL", "CODCIVIL", "DESCIVIL", "NUMCIVIL", "@EMPRESA = "}
        If campo Is TextBox8 Then Return New Object() {Label10, "NACIONALIDAD", "CODNACIONALIDAD", "DESNACIONALIDAD", "NUMNACIONALIDAD", "@EMPRESA = "}
        If campo Is TextBox9 Then Return New Object() {Label12, "SEXO", "CODSEXO", "DESSEXO", "NUMSEXO", "@EMPRESA = "}
        If campo Is TextBox10 Then Return New Object() {Label14, "NIVELESTUDIOS", "CODNIVEL", "DESNIVEL", "NUMNIVEL", "@EMPRESA = "}
        If campo Is TextBox11 Then Return New Object() {Label16, "PROFESION", "CODPROFESION", "DESPROFESION", "NUMPROFESION", "@EMPRESA = "}
        If campo Is TextBox12 Then Return New Object() {Label21, "DEPARTAMENTOEMPRESA", "CODDEPARTAMENTO", "DESDEPARTAMENTO", "NUMDEPARTAMENTO", "@EMPRESA = "}
        If campo Is TextBox13 Then Return New Object() {Label23, "DIVISIONEMPRESA", "CODDIVISION", "DESDIVISION", "NUMDIVISION", "@EMPRESA = "}
        If campo Is TextBox15 Then Return New Object() {Label29, "CARGO", "CODCARGO", "DESCARGO", "NUMCARGO", "@EMPRESA = "}
        If campo Is TextBox16 Then Return New Object() {Label31, "CATEGORIA", "CODCATEGORIA", "DESCATEGORIA", "NUMCATEGORIA", "@EMPRESA = "}
        If campo Is TextBox17 Then Return New Object() {Label34, "TIPOSALARIO", "CODTIPOSALARIO", "DESTIPOSALARIO", "NUMTIPOSALARIO", "@EMPRESA = "}
        If campo Is TextBox18 Then Return New Object() {Label36, "TIPOLIQUIDACION", "CODLIQUIDACION", "DESLIQUIDACION", "NUMLIQUIDACION", "@EMPRESA = "}
        ' The description is an SQL expression: the trimmed surname, a space, then the trimmed
        ' name, e.g. APELLIDO "A  " and NOMBRE "B" give "A B".
        If campo Is TextBox20 Then Return New Object() {Label40, "CLIENTES", "CODCLIENTE", "LTRIM(RTRIM(APELLIDO) +' '+ RTRIM(NOMBRE))", "NUMCLIENTE", "CODEMPRESA = "}
        If campo Is TextBox21 Then Return New Object() {Label42, "COBRADOR", "CODCOBRADOR", "DESCOBRADOR", "NUMCOBRADOR", "CODEMPRESA = "}
        If campo Is TextBox26 Then Return New Object() {Label73, "VENDEDOR", "CODVENDEDOR", "DESVENDEDOR", "NUMVENDEDOR", "CODEMPRESA = "}
        ' Any other sender gets Label45 and the SEXO table; among this form's handlers, that is
        ' TextBox23.
        Return New Object() {Label45, "SEXO", "CODSEXO", "DESSEXO", "NUMSEXO", "@EMPRESA = "}
    End Function

    ''' <summary>
    ''' Enter moves on; "*" opens the search of the field's table and brings back the code (Tag),
    ''' the number (Text) and the description (label).
    ''' </summary>
    Private Sub Codigo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox7.KeyPress, TextBox8.KeyPress, TextBox9.KeyPress, _
            TextBox10.KeyPress, TextBox11.KeyPress, TextBox12.KeyPress, TextBox13.KeyPress, TextBox15.KeyPress, TextBox16.KeyPress, TextBox17.KeyPress, TextBox18.KeyPress, _
            TextBox20.KeyPress, TextBox21.KeyPress, TextBox23.KeyPress, TextBox26.KeyPress
        Dim nTecla As Short = Asc(e.KeyChar)

        If InStr(StringCadena, Chr(nTecla)) = 0 Then
            nTecla = 0
        Else
            ' Enter moves to the next tab stop of the field's parent, as in Campo_KeyPress.
            If nTecla = 13 Then sender.Parent.SelectNextControl(sender, True, True, False, True)
            If nTecla = 42 Then
                Dim t() As Object = Tabla(sender)
                ' The arguments are table, description column, code column, number column,
                ' "Buscar", condition and ten blank strings; the order puts the description column
                ' before the code column. The result comes back through the shared
                ' Campo_clave_tablas, Campo_numero_tablas and Campo_descripcion_tablas.
                Buscar_Tabla(t(1), t(3), t(2), t(4), "Buscar", t(5), "", "", "", "", "", "", "", "", "", "")
                ' A code of 0 is taken as no choice, which leaves the field and its label
                ' unchanged.
                If CDbl(Campo_clave_tablas) <> 0 Then
                    sender.Tag = Campo_clave_tablas
                    sender.Text = Campo_numero_tablas
                    t(0).Text = Campo_descripcion_tablas
                End If
                ' The "*" is always swallowed, whether or not something was chosen.
                nTecla = 0
            End If
        End If

        If nTecla = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' While editing, the number typed leaves its code in Tag and its description in the label; an
    ''' unknown one is reported and disables cmdGrabar until it is mended.
    ''' </summary>
    Private Sub Codigo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox7.Validated, TextBox8.Validated, TextBox9.Validated, _
            TextBox10.Validated, TextBox11.Validated, TextBox12.Validated, TextBox13.Validated, TextBox15.Validated, TextBox16.Validated, TextBox17.Validated, TextBox18.Validated, _
            TextBox20.Validated, TextBox21.Validated, TextBox23.Validated, TextBox26.Validated
        ' Validation runs only while cmdCancelar is enabled; otherwise leaving a field changes
        ' nothing.
        If Not cmdCancelar.Enabled Then Exit Sub
        Dim t() As Object = Tabla(sender)
        ' A blank field clears its code and label and enables cmdGrabar, even if another field
        ' disabled it earlier.
        If sender.Text.Trim = "" Then
            sender.Tag = 0
            t(0).Text = ""
            cmdGrabar.Enabled = True
        ElseIf t(5) = "CODEMPRESA = " Then
            ' Company-bound tables are checked by funcion, which receives the button, the field,
            ' the label, the code column, the table, the description column, the number column and
            ' EmpCodigo. The text it returns is passed to Mensaje.
            Mensaje(funcion.validacion_codigo_tabla_dependiente(cmdGrabar, sender, t(0), t(2), t(1), t(3), t(4), EmpCodigo))
        Else
            ' For example, TextBox7 holding "3" reads "CODCIVIL, DESCIVIL" from ESTADOCIVIL where
            ' NUMCIVIL equals "3". Column 0 of the row is then the code and column 1 the
            ' description.
            Dim fila As DataRow = LeerFila(t(2) & ", " & t(3), t(1), t(4), sender.Text.Trim)
            ' cmdGrabar is enabled exactly when the number was found.
            cmdGrabar.Enabled = Not fila Is Nothing
            If fila Is Nothing Then
                sender.Tag = 0
                t(0).Text = ""
                Mensaje("El código no existe")
            Else
                ' Tag gets the code and the label gets the trimmed description, the same places
                ' Codigo_KeyPress fills after a search.
                sender.Tag = fila(0)
                t(0).Text = fila(1).ToString.Trim
            End If
        End If
    End Sub

    ''' <summary>
    ''' The first row of campos in tabla whose campoClave is valor, or Nothing; for the lookup
    ''' tables that have no company, which funcion's lookups filter by.
    ''' </summary>
    Private Function LeerFila(ByVal campos As String, ByVal tabla As String, ByVal campoClave As String, ByVal valor As Object) As DataRow
        ' cn starts as Nothing and is handed to ser.Abrir; the adapter below uses whatever cn
        ' holds after that call.
        Dim ser As New BD.ABD
        Dim cn As SqlConnection = Nothing
        Dim dt As New DataTable
        ser.Abrir(cn)
        Try
            ' Only the value travels as a parameter. The columns, table and key column are pasted
            ' into the SQL text, so they must be plain names such as those Tabla returns.
            Dim da As New SqlDataAdapter("SELECT " & campos & " FROM " & tabla & " WHERE " & campoClave & " = @VALOR", cn)
            da.SelectCommand.Parameters.AddWithValue("@VALOR", valor)
            da.Fill(dt)
        Finally
            ' Finally hands the connection to ser.Cerrar even when Fill throws; the exception then
            ' goes on to the caller, and Codigo_Validated does not catch it.
            ser.Cerrar(cn)
        End Try
        ' An empty result gives Nothing. If several rows match, the first one returned is used,
        ' and with no ORDER BY which row that is depends on the server.
        If dt.Rows.Count = 0 Then Return Nothing
        ' The returned row still belongs to dt, so its column indexes follow the order given in
        ' campos.
        Return dt.Rows(0)
    End Function

End Class
