Imports Funcion.BaseDato

Imports System.Data.SqlClient

Partial Public Class Empleado
    Inherits System.Windows.Forms.Form

#Region " Deteccion de Cambios "

#End Region


    Private Sub EliminarHijos()
        Dim aviso As frmMensaje
        ' A negative linea skips deletion, but the grid is still refreshed below.
        If linea >= 0 Then
            ' An empty TextBox24 means no line is loaded, so the row is only deselected and
            ' nothing is asked. The Catch ignores a grid with no current row.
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
                ' Keep the chosen index before linea is reset to 0. i is then reused as the
                ' renumbering counter.
                Dim i As Integer = linea 'Actual
                linea = 0

                Try
                    dtHijos.Rows(i).Delete()

                    TextBox22.Text = dtHijos.Rows.Count
                Catch ex As Exception
                    Principal.Mensaje("Seleccione una Linea!")
                End Try


                ' Renumber Lin from 1 so it stays continuous. For example, after removing the
                ' second of three rows, the remaining rows become 1 and 2.
                For i = 0 To dtHijos.Rows.Count - 1
                    dtHijos.Rows(i)("Lin") = i + 1

                Next
                ' Deletion returns estadoDetalle to 0. Loading a row for editing sets it to 2.
                estadoDetalle = 0
            Else
                dgHijos.UnSelect(dgHijos.CurrentRowIndex)
            End If
            aviso.Dispose()
        End If
        MostrarDataGrid()
        AgregarNuevosHijos()
    End Sub


    ''' <summary>
    ''' All four buttons are recomputed whichever panel fires, so each font always matches its
    ''' panel's visibility.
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


    ''' <summary>
    ''' Panel4 has its own handler because showing or hiding it must also rebind the children grid.
    ''' </summary>
    Private Sub Panel4_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel4.VisibleChanged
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
            ' Any nonzero count is True. The cursor is then placed on the last row, first column.
            If dtHijos.Rows.Count Then
                dgHijos.DataSource = dtHijos
                nfila = dtHijos.Rows.Count - 1
                column = New DataGridCell(nfila, 0)
                dgHijos.CurrentCell = (column)
            Else
                ' Unbind when the table is empty or the panel is hidden.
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
        ' Rows load for editing only while cmdGrabar is enabled.
        If cmdGrabar.Enabled Then
            Try
                Dim dg As DataGrid = CType(sender, DataGrid)

                Dim info As DataGrid.HitTestInfo = dg.HitTest(e.X, e.Y)
                ' If the hit test, selection or load throws, linea is put back to its previous
                ' value.
                old = linea
                linea = info.Row
                dgHijos.Select(info.Row)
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

End Class
