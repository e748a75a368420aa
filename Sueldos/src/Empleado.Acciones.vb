' Holds the record actions of the employee form: checking and saving, cancelling, deleting, moving
' between records, searching, and removing data bindings. The caption of cmdGrabar carries the
' mode. "&Grabar" saves a new employee through sentEmpleado.Insertar, and "&Grabar Mod." updates
' the shown one through sentEmpleado.Modificar. Grabar and Cancelar both return the caption to
' "&Grabar". The navigation methods share one sequence: VerificarDatos, then move the
' BindingContext position of dtCodigo, then AsignarDataBinds to refill the controls. Cancelar and
' LimpiarDatabinds both try to delete the file at direccionTemporal and ignore any failure.
Imports System.Data.SqlClient
Imports System.IO
Imports Funcion.BD
Imports System.Drawing
Imports System.Drawing.Bitmap

Partial Public Class Empleado
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks the required fields in a fixed order and stops at the first empty one, then releases
    ''' the picture, saves, and resets the form. If any check fails, nothing is saved and the form
    ''' stays as the user left it.
    ''' </summary>
    Private Sub Grabar()

        ' Each check trims the text first, so a field holding only spaces counts as empty and
        ' blocks the save.
        If TextBox1.Text.Trim = "" Then
            Mensaje("Ingrese un código")
            TextBox1.Focus()
            Exit Sub
        End If

        If TextBox2.Text.Trim = "" Then
            Mensaje("Ingrese un Nombre")
            TextBox2.Focus()
            Exit Sub
        End If
        If TextBox3.Text.Trim = "" Then
            Mensaje("Ingrese un Apellido")
            TextBox3.Focus()
            Exit Sub
        End If

        ' From here on, a failing check shows only the panel that holds the field: Panel1 for
        ' personal data, Panel2 for job data, Panel3 for the IPS pair. Focus has no effect on a
        ' control that is not visible, so the panel must be shown before Focus is called.
        If TextBox4.Text.Trim = "" Then
            Mensaje("Ingrese un DNI")
            Me.Panel0.Visible = False
            Me.Panel1.Visible = True
            Me.Panel2.Visible = False
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
            TextBox4.Focus()
            Exit Sub
        End If

        ' A date control is treated as empty when its FechaCadena is an empty string.
        If Fecha1.FechaCadena = "" Then
            Mensaje("Ingrese una Fecha de Nacimiento")
            Me.Panel0.Visible = False
            Me.Panel1.Visible = True
            Me.Panel2.Visible = False
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
            Fecha1.Focus()
            Exit Sub
        End If

        If Fecha2.FechaCadena = "" Then
            Mensaje("Ingrese una Fecha de Ingreso")
            Me.Panel0.Visible = False
            Me.Panel1.Visible = True
            Me.Panel2.Visible = False
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
            Fecha2.Focus()
            Exit Sub
        End If

        If TextBox7.Text.Trim = "" Then
            Mensaje("Ingrese un Estado Civil")
            Me.Panel0.Visible = False
            Me.Panel1.Visible = True
            Me.Panel2.Visible = False
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
            TextBox7.Focus()
            Exit Sub
        End If

        If TextBox8.Text.Trim = "" Then
            Mensaje("Ingrese una Nacionalidad")
            Me.Panel0.Visible = False
            Me.Panel1.Visible = True
            Me.Panel2.Visible = False
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
            TextBox8.Focus()
            Exit Sub
        End If

        If TextBox9.Text.Trim = "" Then
            Mensaje("Ingrese un Sexo")
            Me.Panel0.Visible = False
            Me.Panel1.Visible = True
            Me.Panel2.Visible = False
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
            TextBox9.Focus()
            Exit Sub
        End If
        If TextBox10.Text.Trim = "" Then
            Mensaje("Ingrese un Nivel de Estudio")
            Me.Panel0.Visible = False
            Me.Panel1.Visible = True
            Me.Panel2.Visible = False
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
            TextBox10.Focus()
            Exit Sub
        End If
        If TextBox11.Text.Trim = "" Then
            Mensaje("Ingrese una Profesión")
            Me.Panel0.Visible = False
            Me.Panel1.Visible = True
            Me.Panel2.Visible = False
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
            TextBox11.Focus()
            Exit Sub
        End If
        If TextBox12.Text.Trim = "" Then
            Mensaje("Ingrese un Departamento")
            Me.Panel0.Visible = False
            Me.Panel1.Visible = False
            Me.Panel2.Visible = True
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
            TextBox12.Focus()
            Exit Sub
        End If
        If TextBox12.Text.Trim = "" Then
            Mensaje("Ingrese un Departamento")
            Me.Panel0.Visible = False
            Me.Panel1.Visible = False
            Me.Panel2.Visible = True
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
            TextBox12.Focus()
            Exit Sub
        End If
        If TextBox13.Text.Trim = "" Then
            Mensaje("Ingrese una División")
            Me.Panel0.Visible = False
            Me.Panel1.Visible = False
            Me.Panel2.Visible = True
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
            TextBox13.Focus()
            Exit Sub
        End If

        If TextBox15.Text.Trim = "" Then
            Mensaje("Ingrese un Cargo")
            Me.Panel0.Visible = False
            Me.Panel1.Visible = False
            Me.Panel2.Visible = True
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
            TextBox15.Focus()
            Exit Sub
        End If

        If TextBox16.Text.Trim = "" Then
            Mensaje("Ingrese una Categoría")
            Me.Panel0.Visible = False
            Me.Panel1.Visible = False
            Me.Panel2.Visible = True
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
            TextBox16.Focus()
            Exit Sub
        End If

        If TextBox17.Text.Trim = "" Then
            Mensaje("Ingrese un Tipo de Salario")
            Me.Panel0.Visible = False
            Me.Panel1.Visible = False
            Me.Panel2.Visible = True
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False
            TextBox17.Focus()
            Exit Sub
        End If

        If TextBox18.Text.Trim = "" Then
            Mensaje("Ingrese un Tipo de Liquidación")
            Me.Panel0.Visible = False
            Me.Panel1.Visible = False
            Me.Panel2.Visible = True
            Me.Panel3.Visible = False
            Me.Panel4.Visible = False

            TextBox18.Focus()
            Exit Sub
        End If



        ' The IPS start date and the IPS number must be given together or both left out. If Fecha4
        ' has a date but TextBox14 is empty, the message asks for the number. If TextBox14 has a
        ' number but Fecha4 is empty, the message asks for the date and focus goes to Fecha4. Both
        ' filled or both empty passes.
        If Fecha4.FechaCadena <> "" Then
            If TextBox14.Text = "" Then
                Mensaje("Ingrese un Número de IPS")
                Me.Panel0.Visible = False
                Me.Panel1.Visible = False
                Me.Panel2.Visible = False
                Me.Panel3.Visible = True
                Me.Panel4.Visible = False
                TextBox14.Focus()
                Exit Sub
            End If
        Else
            If TextBox14.Text <> "" Then
                Mensaje("Ingrese una Fecha de ingreso a IPS")
                Me.Panel0.Visible = False
                Me.Panel1.Visible = False
                Me.Panel2.Visible = False
                Me.Panel3.Visible = True
                Me.Panel4.Visible = False
                Fecha4.Focus()
                Exit Sub
            End If
        End If

        ' Image.FromFile keeps its source file locked until the image is disposed, so the picture
        ' is released before saving. The empty Catch absorbs the exception raised when the picture
        ' box has no image. The box lets go of it too, or its next repaint fails on the disposed image.
        Try
            PictureBox1.Image.Dispose()
            PictureBox1.Image = Nothing
        Catch ex As Exception
        End Try

        ' An exact match on "&Grabar" inserts; any other caption updates. Lookup fields pass Val
        ' of their Tag rather than their text, so the stored key is sent: a tag of "12" gives 12,
        ' and one that is not a number gives 0.
        If cmdGrabar.Text = "&Grabar" Then

            ' All arguments are positional, so their order must match Insertar's parameter list.
            ' Adding or moving a field means changing this call and the Modificar call below
            ' together.
            If sentEmpleado.Insertar(TextBox1.Text,
                                            TextBox2.Text,
                                            TextBox3.Text,
                                            TextBox19.Text,
                                             TextBox4.Text,
                                              TextBox5.Text,
                                               TextBox6.Text,
                                            Fecha1.Text,
                                            Fecha2.Text,
                                             Fecha3.FechaCadena,
                                                      Val(TextBox7.Tag),
                                                        Val(TextBox8.Tag),
                                                         Val(TextBox9.Tag),
                                                          Val(TextBox10.Tag),
                                                           Val(TextBox11.Tag),
                                                            Val(TextBox12.Tag),
                                                             Val(TextBox13.Tag),
                                                              Val(TextBox15.Tag),
                                                               Val(TextBox16.Tag),
                                                                Val(TextBox17.Tag),
                                                                 Val(TextBox18.Tag),
                                                                   Fecha4.FechaCadena,
                                                                    TextBox14.Text,
                                                                      FlatCheckBox1.Checked,
                                                                       Val(TextBox20.Tag),
                                                                        Val(TextBox21.Tag),
                                                     Val(TextBox26.Tag),
                                                                        TextBox25.Text,
                                                                          dtHijos, UsuCodigo, EmpCodigo,
                                   direccionImagen) = True Then
                Mensaje("Registro guardado correctamente")


            Else
                ' Exiting here skips the reset below, so the entered data stays on screen for
                ' another try. The picture box stays empty, because its image was already released
                ' above.
                Mensaje("El registro no se ha guardado")
                Exit Sub
            End If


        Else


            ' An update identifies the employee by the key kept in TextBox1.Tag, whereas an insert
            ' sends the code typed into TextBox1.
            If sentEmpleado.Modificar(Val(TextBox1.Tag),
                                       TextBox2.Text,
                                            TextBox3.Text,
                                            TextBox19.Text,
                                            TextBox4.Text,
                                             TextBox5.Text,
                                              TextBox6.Text,
                                           Fecha1.Text,
                                            Fecha2.Text,
                                              Fecha3.FechaCadena,
                                               Val(TextBox7.Tag),
                                                Val(TextBox8.Tag),
                                                 Val(TextBox9.Tag),
                                                  Val(TextBox10.Tag),
                                                   Val(TextBox11.Tag),
                                                    Val(TextBox12.Tag),
                                                     Val(TextBox13.Tag),
                                                      Val(TextBox15.Tag),
                                                       Val(TextBox16.Tag),
                                                        Val(TextBox17.Tag),
                                                         Val(TextBox18.Tag),
                                                            Fecha4.FechaCadena,
                                                              TextBox14.Text,
                                                                FlatCheckBox1.Checked,
                                                                 Val(TextBox20.Tag),
                                                                  Val(TextBox21.Tag),
                                                                   Val(TextBox26.Tag),
                                                                    TextBox25.Text,
                                                                      dtHijos, UsuCodigo, EmpCodigo,
                               direccionImagen) = True Then

                Mensaje("Registro Modificado")
            Else
                Mensaje("Registro No se Modifico")
                Exit Sub
            End If

        End If
        ' The steps from here on run only after a successful save. CargarDatos is set to True
        ' here, as in Cancelar and Eliminar, before the data is reloaded or rebound.
        TextBox1.ReadOnly = False

        HabilitarBotones()
        Me.cmdNuevo.Focus()
        CargarDatos = True
        ' Edit mode: the caption goes back to "&Grabar", Panel5 is swapped for Panel6, and the
        ' picture is reloaded from direccionImagen because it was released before saving.
        ' Bitmap.FromFile locks that file again until the next release.
        If cmdGrabar.Text = "&Grabar Mod." Then

            cmdGrabar.Text = "&Grabar"

            Me.Panel5.Visible = False
            Me.Panel6.Visible = True
            LinkLabel1.Enabled = False

            If direccionImagen <> "" Then
                PictureBox1.Image = Bitmap.FromFile(direccionImagen)
            Else
                PictureBox1.Image = Nothing
            End If

        Else
            ' New-record mode: after clearing and reloading, the view moves to the last row of
            ' dtCodigo and binds it. With 10 rows, Position becomes 9.
            Limpiar()
            VerificarDatos()
            Me.BindingContext(dtCodigo).Position = Me.BindingContext(dtCodigo).Count - 1
            AsignarDataBinds()
        End If


    End Sub

    ''' <summary>
    ''' Ends editing without saving. In edit mode, rebinding the current row through
    ''' AsignarDataBinds replaces the unsaved edits with the stored values. In new-record mode, the
    ''' form is cleared and the data reloaded.
    ''' </summary>
    Private Sub Cancelar()

        TextBox1.ReadOnly = False

        HabilitarBotones()
        Me.cmdNuevo.Focus()
        CargarDatos = True
        If cmdGrabar.Text = "&Grabar Mod." Then


            cmdGrabar.Text = "&Grabar"

            LinkLabel1.Enabled = False
            Me.Panel5.Visible = False
            Me.Panel6.Visible = True
            AsignarDataBinds()

        Else

            Limpiar()
            VerificarDatos()
        End If
        ' File.Delete does not throw for a file that does not exist. It does throw for an empty or
        ' Nothing path or a file in use, and the empty Catch absorbs those cases.
        Try
            File.Delete(direccionTemporal)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs only when TextBox1.Tag holds a nonzero key, that is, when a saved record is shown. A
    ''' blank form never reaches the database.
    ''' </summary>
    Private Sub Eliminar()

        If Val(TextBox1.Tag) <> 0 Then

            ' frmMensaje asks for confirmation, and only a Yes answer proceeds. A form shown with
            ' ShowDialog is not disposed when it closes, so it is disposed explicitly after the
            ' answer is read.
            Dim F As New frmMensaje

            F.lblMensaje.Text = "¿Está seguro de eliminar este registro?"
            F.ShowDialog()
            If F.DialogResult = Windows.Forms.DialogResult.Yes Then
                ' On success the form is cleared and the data reloaded, so the deleted row
                ' disappears from navigation. On failure the record stays on screen.
                If sentEmpleado.Eliminar(Val(TextBox1.Tag)) = True Then
                    Limpiar()
                    CargarDatos = True
                    VerificarDatos()
                    Mensaje("Registro Eliminado")
                Else
                    Mensaje("Registro no fue Eliminado")
                End If
            End If
            F.Dispose()
        End If
        ' Focus returns to cmdNuevo in every case, even when nothing was deleted.
        Me.cmdNuevo.Focus()
    End Sub

    ''' <summary>
    ''' Each move first calls VerificarDatos, then changes the position, then rebinds the controls
    ''' to the row now current.
    ''' </summary>
    Private Sub Primero()
        VerificarDatos()
        Me.BindingContext(dtCodigo).Position = 0
        AsignarDataBinds()
    End Sub

    Private Sub Anterior()
        VerificarDatos()
        ' The position setter keeps the value within 0 to Count-1, so moving back from the first
        ' row stays on row 0.
        Me.BindingContext(dtCodigo).Position -= 1
        AsignarDataBinds()
    End Sub

    Private Sub Siguiente()
        VerificarDatos()
        ' Moving past the last row also stays in range: at Position 9 of 10 rows, adding 1 leaves
        ' it at 9.
        Me.BindingContext(dtCodigo).Position += 1
        AsignarDataBinds()
    End Sub

    Private Sub Ultimo()
        VerificarDatos()
        Me.BindingContext(dtCodigo).Position = Me.BindingContext(dtCodigo).Count - 1
        AsignarDataBinds()
    End Sub

    ''' <summary>
    ''' Opens a search over the EMPLEADO table. The later arguments come in column and caption
    ''' pairs, such as "NOMBRE" shown as "Nombre"; empty pairs are unused. The chosen key comes back
    ''' in Campo_clave_tablas.
    ''' </summary>
    Private Sub Buscar()

        Buscar_Tabla(
            "EMPLEADO",
            "APELLIDO",
            "CODEMPLEADO",
            "NUMEMPLEADO",
            "Buscar Empleado",
            "",
            "",
            "",
    "NOMBRE", "Nombre",
    "DOCUMENTOIDENTIDAD", "DNI",
"NUMEROIPS", "Número IPS",
"", "")

        ' The If treats any nonzero number as True, so a result of 0 leaves the current record in
        ' place. Otherwise the key goes into TextBox1.Tag, which Eliminar and Modificar read, and
        ' that record is bound.
        If CDbl(Campo_clave_tablas) Then
            TextBox1.Tag = (Campo_clave_tablas)
            AsignarDataBindsBuscar(CLng(Campo_clave_tablas))
        End If

    End Sub

    ''' <summary>
    ''' Removes every binding from the form and from each bound control. WinForms rejects a second
    ''' binding to the same property of a control, so these must be cleared before binding again.
    ''' </summary>
    Private Sub LimpiarDatabinds()

        Me.DataBindings.Clear()
        Me.TextBox1.DataBindings.Clear()
        Me.TextBox2.DataBindings.Clear()
        Me.TextBox3.DataBindings.Clear()
        Me.TextBox19.DataBindings.Clear()
        Me.TextBox4.DataBindings.Clear()
        Me.TextBox5.DataBindings.Clear()
        Me.TextBox6.DataBindings.Clear()
        Me.TextBox7.DataBindings.Clear()
        Me.TextBox8.DataBindings.Clear()
        Me.TextBox9.DataBindings.Clear()
        Me.TextBox10.DataBindings.Clear()
        Me.TextBox11.DataBindings.Clear()
        Me.TextBox12.DataBindings.Clear()
        Me.TextBox13.DataBindings.Clear()
        Me.TextBox14.DataBindings.Clear()
        Me.TextBox15.DataBindings.Clear()
        Me.TextBox16.DataBindings.Clear()
        Me.TextBox17.DataBindings.Clear()
        Me.TextBox18.DataBindings.Clear()
        Me.TextBox20.DataBindings.Clear()
        Me.TextBox21.DataBindings.Clear()
        Me.TextBox22.DataBindings.Clear()
        Me.TextBox25.DataBindings.Clear()
        Me.TextBox26.DataBindings.Clear()
        Me.Label10.DataBindings.Clear()
        Me.Label8.DataBindings.Clear()
        Me.Label12.DataBindings.Clear()
        Me.Label14.DataBindings.Clear()
        Me.Label16.DataBindings.Clear()
        Me.Label21.DataBindings.Clear()
        Me.Label23.DataBindings.Clear()
        Me.Label29.DataBindings.Clear()
        Me.Label31.DataBindings.Clear()
        Me.Label34.DataBindings.Clear()
        Me.Label36.DataBindings.Clear()
        Me.Label40.DataBindings.Clear()
        Me.Label42.DataBindings.Clear()
        Me.Label73.DataBindings.Clear()
        Me.PictureBox1.DataBindings.Clear()
        Me.FlatCheckBox1.DataBindings.Clear()
        Me.Fecha1.DataBindings.Clear()
        Me.Fecha2.DataBindings.Clear()
        Me.Fecha3.DataBindings.Clear()
        Me.Fecha4.DataBindings.Clear()
        ' Repaints the date controls so they stop showing the values of their former bindings.
        Fecha1.Refresh()
        Fecha2.Refresh()
        Fecha3.Refresh()
        Fecha4.Refresh()
        ' Deletes the temporary file as Cancelar does, ignoring a missing path or a file still in
        ' use.
        Try
            File.Delete(direccionTemporal)
        Catch ex As Exception

        Finally


        End Try
    End Sub

End Class
