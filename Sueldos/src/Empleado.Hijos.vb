' Keeps the employee form's list of children: dtHijos holds the rows, dgHijos shows them, and an
' editor (TextBox24 name, TextBox23 with the sex code in its Tag, Label45 sex name, Fecha5 birth
' date) fills in or edits one row. CargarHijos loads the rows through sentEmpleado. A grid click
' sets linea and loads that row, and ActualizarHijos writes the editor back to it or appends a new
' row. Each add, change or delete ends with MostrarDataGrid to rebind the grid and
' AgregarNuevosHijos to clear the editor. TextBox22 mirrors the row count. The panel handlers bold
' the button of whichever panel is visible.
Imports Funcion.BaseDato

Imports System.Data.SqlClient

Partial Public Class Empleado
    Inherits System.Windows.Forms.Form

#Region " Deteccion de Cambios "

#End Region


    ''' <summary>
    ''' Deletes row linea after a confirmation dialog, then renumbers Lin and refreshes the grid and
    ''' editor.
    ''' </summary>
    Private Sub EliminarHijos()
        Dim aviso As frmMensaje
        If linea >= 0 Then
            ' An empty name box means no row has been loaded by a click, so nothing is deleted;
            ' the highlight is only cleared.
            If TextBox24.Text = "" Then
                Try
                    dgHijos.UnSelect(dgHijos.CurrentRowIndex)
                Catch exp As Exception

                Finally
                    TextBox24.Focus()
                End Try
                Return
            End If

            aviso = New frmMensaje
            aviso.lblMensaje.Text = "Desea eliminar este detalle?"
            aviso.ShowDialog()
            If aviso.DialogResult = DialogResult.Yes Then
                Dim dsdetalles As New DataSet
                Dim i As Integer = linea 'Actual
                ' linea is reset so a stale index is not reused by a later delete or update.
                linea = 0

                Try
                    dtHijos.Rows(i).Delete()

                    TextBox22.Text = dtHijos.Rows.Count
                Catch ex As Exception
                    ' Reached when linea does not point to a row of dtHijos, for example after an
                    ' earlier delete has shortened the table.
                    Principal.Mensaje("Seleccione una Linea!")
                End Try


                ' Lin is rewritten as position plus one so the numbering stays contiguous from 1
                ' after a row goes away.
                For i = 0 To dtHijos.Rows.Count - 1
                    dtHijos.Rows(i)("Lin") = i + 1

                Next
                estadoDetalle = 0
            Else
                dgHijos.UnSelect(dgHijos.CurrentRowIndex)
            End If
            aviso.Dispose()
        End If
        ' Runs whether or not anything was deleted, so the grid is rebound and the editor is
        ' emptied in every case.
        MostrarDataGrid()
        AgregarNuevosHijos()
    End Sub


    ''' <summary>
    ''' One handler serves four panels. Each button's font is recomputed from its own panel, so the
    ''' shown panel's button is bold, like a selected tab.
    ''' </summary>
    Private Sub Panel_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel0.VisibleChanged, Panel2.VisibleChanged, Panel3.VisibleChanged, Panel1.VisibleChanged

        If Panel0.Visible Then
            cmdImagen.Font = New Font("Microsoft Sans Serif", 8, FontStyle.Bold)
        Else
            cmdImagen.Font = New Font("Microsoft Sans Serif", 8, FontStyle.Regular)
        End If

        If Panel1.Visible Then
            cmdGenerales.Font = New Font("Microsoft Sans Serif", 8, FontStyle.Bold)
        Else
            cmdGenerales.Font = New Font("Microsoft Sans Serif", 8, FontStyle.Regular)
        End If

        If Panel2.Visible Then
            cmdEmpresa.Font = New Font("Microsoft Sans Serif", 8, FontStyle.Bold)
        Else
            cmdEmpresa.Font = New Font("Microsoft Sans Serif", 8, FontStyle.Regular)
        End If

        If Panel3.Visible Then
            cmdIPS.Font = New Font("Microsoft Sans Serif", 8, FontStyle.Bold)
        Else
            cmdIPS.Font = New Font("Microsoft Sans Serif", 8, FontStyle.Regular)
        End If


    End Sub


    Private Sub Panel4_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel4.VisibleChanged
        ' The grid is rebound here because MostrarDataGrid binds dtHijos only while Panel4 is
        ' visible.
        MostrarDataGrid()
        If Panel4.Visible Then
            cmdHijos.Font = New Font("Microsoft Sans Serif", 8, FontStyle.Bold)
        Else
            cmdHijos.Font = New Font("Microsoft Sans Serif", 8, FontStyle.Regular)
        End If

    End Sub

    Private Sub MostrarDataGrid()
        Dim column As DataGridCell
        Dim nfila As Integer
        MakeStyleHijos()
        If Panel4.Visible Then
            ' A nonzero count converts to True, so the grid is bound only when there is at least
            ' one child; the current cell then goes to the last row.
            If dtHijos.Rows.Count Then
                dgHijos.DataSource = dtHijos
                nfila = dtHijos.Rows.Count - 1
                column = New DataGridCell(nfila, 0)
                dgHijos.CurrentCell = (column)
            Else
                ' With no rows or a hidden panel, the grid is left unbound and without styles.
                dgHijos.TableStyles.Clear()
                dgHijos.DataSource = Nothing
            End If
        Else
            dgHijos.TableStyles.Clear()
            dgHijos.DataSource = Nothing
        End If

        If cmdGrabar.Enabled Then
            cmdGrabar.Focus()
        Else
            Me.cmdNuevo.Focus()
        End If
    End Sub


    Private Sub dgHijos_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgHijos.MouseUp
        Dim old As Integer
        ' Rows can be picked only while cmdGrabar is enabled; otherwise focus goes to cmdNuevo.
        If cmdGrabar.Enabled Then
            Try
                Dim dg As DataGrid = CType(sender, DataGrid)

                Dim info As DataGrid.HitTestInfo = dg.HitTest(e.X, e.Y)
                old = linea
                ' HitTest gives Row -1 for a click outside the rows. The select or load then
                ' throws, and the catch restores the previous linea.
                linea = info.Row
                dgHijos.Select(info.Row)
                ' Marks the editor as editing an existing row, so ActualizarHijos overwrites row
                ' linea instead of appending.
                estadoDetalle = 2
                CargarLineaHijos()


            Catch exp As Exception
                linea = old

            Finally
                TextBox24.Focus()
            End Try

        Else
            Me.cmdNuevo.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Copies the children of the employee in TextBox1.Tag into dtHijos, numbered by Lin, and shows
    ''' them.
    ''' </summary>
    Private Sub CargarHijos()
        Dim rstHijos As DataTable = sentEmpleado.DsRecorrerHijos(Val(TextBox1.Tag))
        Dim hijo As DataRow
        ' Clearing first keeps a reload from duplicating rows.
        dtHijos.Rows.Clear()
        For Each hijo In rstHijos.Rows
            newRow1 = dtHijos.NewRow()
            ' Count plus one is read before the row is added, so the rows get Lin 1, 2, 3 in load
            ' order.
            newRow1("Lin") = dtHijos.Rows.Count + 1
            newRow1("NOMBRE") = hijo("NOMBRE")
            newRow1("CODSEXO") = hijo("CODSEXO")
            newRow1("SEXO") = hijo("SEXO")
            ' The date is kept as a short date string, the same form ActualizarHijos stores; a
            ' null date leaves the column unset.
            If Not IsDBNull(hijo("FECHANACIMIENTO")) Then newRow1("FECHANACIMIENTO") = CDate(hijo("FECHANACIMIENTO")).ToShortDateString
            dtHijos.Rows.Add(newRow1)
        Next
        TextBox22.Text = dtHijos.Rows.Count
        MostrarDataGrid()
        AgregarNuevosHijos()
    End Sub

    Private Sub MakeStyleHijos()
        Dim TableStyle As New DataGridTableStyle
        ' Must match the name of dtHijos, or the grid ignores this style.
        TableStyle.MappingName = "HIJOS"
        TableStyle.AlternatingBackColor = Color.LightGray
        ' Sorting stays off so that a grid row index is its dtHijos index, which linea relies on.
        TableStyle.AllowSorting = False
        TableStyle.ReadOnly = True
        TableStyle.SelectionBackColor = Color.PaleGreen
        Dim n As Integer
        ' The three arrays are read in parallel by n: column, header and width. Columns left out
        ' of the style, such as Lin and CODSEXO, are not shown.
        For n = 0 To 2
            Dim TextCol As New DataGridTextBoxColumn
            TextCol.MappingName = New String() {"NOMBRE", "SEXO", "FECHANACIMIENTO"}(n)
            TextCol.HeaderText = New String() {"NOMBRE", "SEXO", "FECHA DE NACIMIENTO"}(n)
            TextCol.Width = New Integer() {200, 100, 140}(n)
            TableStyle.GridColumnStyles.Add(TextCol)
        Next
        dgHijos.TableStyles.Clear()
        dgHijos.TableStyles.Add(TableStyle)
    End Sub

    ''' <summary>
    ''' Loads the child clicked (linea) into the editor; Actualizar then changes that row.
    ''' </summary>
    Private Sub CargarLineaHijos()
        TextBox24.Text = dtHijos.Rows(linea)("NOMBRE")
        TextBox23.Tag = dtHijos.Rows(linea)("CODSEXO")
        ' The Tag keeps CODSEXO, while the box shows the first value LeerFila returns for that
        ' code.
        TextBox23.Text = LeerFila("NUMSEXO", "SEXO", "CODSEXO", TextBox23.Tag)(0)
        Label45.Text = dtHijos.Rows(linea)("SEXO")
        Fecha5.Text = dtHijos.Rows(linea)("FECHANACIMIENTO")
        ' Panel5 holds the editor and is shown so the loaded row can be seen.
        Panel5.Visible = True
    End Sub

    ''' <summary>
    ''' Empties the child editor for a new child.
    ''' </summary>
    Private Sub AgregarNuevosHijos()
        TextBox24.Text = ""
        TextBox23.Text = ""
        ' A Tag of 0 means no sex has been chosen, which ActualizarHijos rejects.
        TextBox23.Tag = 0
        Label45.Text = ""
        Fecha5.ResetText()
        ' Back to 0, so the next Actualizar appends a new row.
        estadoDetalle = 0
        TextBox24.Focus()
    End Sub

    ''' <summary>
    ''' Adds the child in the editor to dtHijos, or changes the row a click loaded (estadoDetalle
    ''' 2). The children reach the database when the employee is saved.
    ''' </summary>
    Private Sub ActualizarHijos()
        ' The checks run in order (name, sex, date); the first failure shows a message, focuses
        ' that field and stops.
        If TextBox24.Text.Trim = "" Then
            Mensaje("Ingrese un Nombre")
            TextBox24.Focus()
            Exit Sub
        End If
        If Val(TextBox23.Tag) = 0 Then
            Mensaje("Ingrese un Sexo")
            TextBox23.Focus()
            Exit Sub
        End If
        If Fecha5.FechaCadena = "" Then
            Mensaje("Ingrese una Fecha de Nacimiento")
            Fecha5.Focus()
            Exit Sub
        End If
        If estadoDetalle = 2 Then
            newRow1 = dtHijos.Rows(linea)
        Else
            newRow1 = dtHijos.NewRow()
            newRow1("Lin") = dtHijos.Rows.Count + 1
            ' The new row is added before its fields are set; it is the same object, so the
            ' assignments below still reach it.
            dtHijos.Rows.Add(newRow1)
        End If
        newRow1("NOMBRE") = TextBox24.Text.Trim
        newRow1("CODSEXO") = Val(TextBox23.Tag)
        newRow1("SEXO") = Label45.Text
        newRow1("FECHANACIMIENTO") = Fecha5.FechaCadena
        TextBox22.Text = dtHijos.Rows.Count
        MostrarDataGrid()
        AgregarNuevosHijos()
    End Sub

    Private Sub Actualizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Actualizar.Click
        ActualizarHijos()
    End Sub

    Private Sub Borrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Borrar.Click
        EliminarHijos()
    End Sub

    Private Sub Ocultar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ocultar.Click
        ' Only hides the editor; its contents and estadoDetalle are left as they are.
        Panel5.Visible = False
    End Sub

End Class
