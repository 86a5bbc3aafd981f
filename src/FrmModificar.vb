Option Compare Text

Imports System.Data.SqlClient

Public Class FrmModificar
    Private Sub Frm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.BackColor = Callavia.Variables_Generales.Color_Fondo
        Cerrar.ForeColor = Variables_Generales.Color_Label
        Cerrar.BackColor = Variables_Generales.Color_Form
        Confirmar.ForeColor = Variables_Generales.Color_Label
        Confirmar.BackColor = Variables_Generales.Color_Form
        Label1.BackColor = Variables_Generales.Color_Form
        Label2.BackColor = Variables_Generales.Color_Form
        Label1.ForeColor = Variables_Generales.Color_Label
        Label2.ForeColor = Variables_Generales.Color_Label

        ' Respuesta(0) picks the editing mode for both this load and Confirmar_Click. In
        ' "Producto" mode the current name comes from the selected row of
        ' FrmProductos.Lista_Productos. Every other mode takes it from Respuesta(2). Both boxes
        ' start with the same text, so confirming without edits is rejected as unchanged.
        If Callavia.Variables_Generales.Respuesta(0) = "Producto" Then
            ' This reads the "Producto" cell of whichever grid row is current when the form opens,
            ' so a row must already be selected in FrmProductos.
            Dim Dato As String = FrmProductos.Lista_Productos.Rows(FrmProductos.Lista_Productos.CurrentRow.Index).Cells("Producto").Value
            Txt_Actual.Text = Dato
            Txt_Nuevo.Text = Dato
        Else
            Txt_Actual.Text = Callavia.Variables_Generales.Respuesta(2)
            Txt_Nuevo.Text = Callavia.Variables_Generales.Respuesta(2)
        End If
    End Sub

    Private Sub Confirmar_Click(sender As Object, e As EventArgs) Handles Confirmar.Click
        ' Single quotes are doubled in both values so they can sit inside the quoted SQL literals
        ' below. Actual is neither trimmed nor case-converted, so the WHERE clauses match the
        ' stored text exactly as it was shown.
        Dim Actual = Txt_Actual.Text.Replace("'", "''")
        ' Proper case, then trim, then quote doubling. For example, " jugo de mora " becomes "Jugo
        ' De Mora", and "o'neil" becomes "O''neil".
        Dim Nuevo = StrConv(Txt_Nuevo.Text, VbStrConv.ProperCase).Trim.Replace("'", "''")

        ' Under Option Compare Text, <> ignores case. Renaming "Pan" to "pan" compares "Pan" with
        ' "Pan" after proper-casing and is rejected as unchanged. The same happens when the only
        ' difference is case or surrounding spaces.
        If Nuevo <> "" AndAlso Nuevo <> Actual Then
            ' Only a Yes answer reaches the updates. Any other answer closes the form untouched.
            Dim Pregunta = MsgBox("¿Esta seguro que desea realizar esta modificacion? Esta opcion no tiene retroceso", MsgBoxStyle.YesNo + MsgBoxStyle.Information, Nombre_Empresa)
            If Pregunta = MsgBoxResult.Yes Then
                Try
                    If Callavia.Variables_Generales.Respuesta(0) = "Producto" Then
                        ' The row position is captured before the updates and the grid refresh
                        ' below, so the same position can be reselected afterwards.
                        Dim Indice = FrmProductos.Lista_Productos.CurrentRow.Index
                        'Productos
                        Instruccion = "UPDATE Productos SET "
                        Instruccion += "Producto = '" & Nuevo & "' "
                        Instruccion += "WHERE Producto = '" & Actual & "'"
                        ' Fun_Ejecutar_Consulta runs whatever is in the shared Instruccion at the
                        ' moment of the call, so each statement must be fully built first. "Datos"
                        ' or "Registros" is passed to choose where it runs. The product rename is
                        ' then repeated across every table that stores the name.
                        Fun_Ejecutar_Consulta("Datos")

                        'Insumos
                        Instruccion = "UPDATE Insumos SET "
                        Instruccion += "Insumo = '" & Nuevo & "' "
                        Instruccion += "WHERE Insumo = '" & Actual & "'"
                        Fun_Ejecutar_Consulta("Datos")

                        'Insumos Asignados
                        Instruccion = "UPDATE Insumos_Asignados SET "
                        Instruccion += "Producto = '" & Nuevo & "' "
                        Instruccion += "WHERE Producto = '" & Actual & "'"
                        Fun_Ejecutar_Consulta("Datos")

                        'Insumos Asignados
                        Instruccion = "UPDATE Insumos_Asignados SET "
                        Instruccion += "Insumo = '" & Nuevo & "' "
                        Instruccion += "WHERE Insumo = '" & Actual & "'"
                        Fun_Ejecutar_Consulta("Datos")

                        'Mesa
                        Instruccion = "UPDATE Mesa SET "
                        Instruccion += "Producto= '" & Nuevo & "' "
                        Instruccion += "WHERE Producto = '" & Actual & "'"
                        Fun_Ejecutar_Consulta("Datos")

                        'Configuracion_Inventario
                        Instruccion = "UPDATE Configuracion_Inventario SET "
                        Instruccion += "Item= '" & Nuevo & "' "
                        Instruccion += "WHERE Item = '" & Actual & "'"
                        Fun_Ejecutar_Consulta("Datos")

                        'Ingresos
                        Instruccion = "UPDATE Ingresos SET "
                        Instruccion += "Producto = '" & Nuevo & "' "
                        Instruccion += "WHERE Producto = '" & Actual & "'"
                        ' Ingresos and Movimientos_Inventario go through "Registros", unlike the
                        ' earlier tables. The statements run one at a time, so if one throws, the
                        ' ones already executed stay applied and the Catch only reports.
                        Fun_Ejecutar_Consulta("Registros")

                        'Movimientos_Inventario
                        Instruccion = "UPDATE Movimientos_Inventario SET "
                        Instruccion += "Insumo= '" & Nuevo & "' "
                        Instruccion += "WHERE Insumo = '" & Actual & "'"
                        Fun_Ejecutar_Consulta("Registros")

                        MsgBox("Datos modificados correctamente", MsgBoxStyle.Information, Nombre_Empresa)
                        ' The success path refreshes the product combo, closes this form, and then
                        ' calls FrmProductos.Modificar.
                        Llenar_Cmb_Productos()
                        Cerrar.PerformClick()
                        FrmProductos.Modificar()

                        ' Reselection is skipped when the remembered position is 0.
                        If Indice > 0 Then FrmProductos.Lista_Productos.Rows(Indice).Cells("Producto").Selected = True
                    ElseIf Callavia.Variables_Generales.Respuesta(0) = "Cliente" Then
                        ' The duplicate check uses the shared Comando and Lector directly on
                        ' Conexion_Datos instead of the Fun_ helpers.
                        Comando.CommandType = CommandType.Text
                        Comando.Connection = Conexion_Datos

                        Instruccion = "SELECT Nombre FROM Clientes WHERE Nombre = '" & Nuevo & "'"
                        Comando.CommandText = Instruccion
                        Lector = Comando.ExecuteReader
                        ' Any matching row means the new name is taken. The loop body runs at most
                        ' once because it exits the Sub. The reader is closed before leaving,
                        ' since the same command and connection are reused afterwards.
                        If Lector.HasRows Then
                            While Lector.Read
                                MsgBox("Estas ingresando un nombre de un cliente que ya esta en el sistema", MsgBoxStyle.Critical, Nombre_Empresa)
                                Txt_Nuevo.Focus()
                                Lector.Close()
                                Exit Sub
                            End While
                        End If
                        ' The reader is closed when no row matched, before the updates use the
                        ' connection again.
                        Lector.Close()

                        Instruccion = "UPDATE Clientes SET "
                        Instruccion += "Nombre = '" & Nuevo & "' "
                        Instruccion += "WHERE Nombre = '" & Actual & "'"
                        ' A client rename updates Clientes and Mesas through "Datos", and Ingresos
                        ' through "Registros".
                        Fun_Ejecutar_Consulta("Datos")

                        Instruccion = "UPDATE Mesas SET "
                        Instruccion += "Cliente = '" & Nuevo & "' "
                        Instruccion += "WHERE Cliente = '" & Actual & "'"
                        Fun_Ejecutar_Consulta("Datos")

                        Instruccion = "UPDATE Ingresos SET "
                        Instruccion += "Cliente = '" & Nuevo & "' "
                        Instruccion += "WHERE Cliente = '" & Actual & "'"
                        Fun_Ejecutar_Consulta("Registros")

                        ' The shared Restriccion value is set before
                        ' Restricciones.Restriccion_Version is called, keeping that order.
                        Callavia.Variables_Generales.Restriccion = "Asistencias"
                        Restricciones.Restriccion_Version()

                        MsgBox("Datos modificados correctamente", MsgBoxStyle.Information, Nombre_Empresa)
                        Cerrar.PerformClick()
                    ElseIf Callavia.Variables_Generales.Respuesta(0) = "Id_Cliente" Then
                        Comando.CommandType = CommandType.Text
                        Comando.Connection = Conexion_Datos

                        ' This works like the name check, but compares the Id column against the
                        ' new value.
                        Instruccion = "SELECT ID FROM Clientes WHERE Id = '" & Nuevo & "'"
                        Comando.CommandText = Instruccion
                        Lector = Comando.ExecuteReader
                        If Lector.HasRows Then
                            While Lector.Read
                                MsgBox("Estas ingresando la identificacion de un cliente que ya esta en el sistema", MsgBoxStyle.Critical, Nombre_Empresa)
                                Txt_Nuevo.Focus()
                                Lector.Close()
                                Exit Sub
                            End While
                        End If
                        Lector.Close()

                        ' The Id change is a single UPDATE on Clientes, executed with
                        ' Comando.ExecuteNonQuery. No other table is touched in this branch.
                        Comando.Connection = Conexion_Datos

                        Instruccion = "UPDATE Clientes SET "
                        Instruccion += "Id = '" & Nuevo & "' "
                        Instruccion += "WHERE Id = '" & Actual & "'"
                        Comando.CommandText = Instruccion
                        Comando.ExecuteNonQuery()

                        MsgBox("Datos modificados correctamente", MsgBoxStyle.Information, Nombre_Empresa)
                        Cerrar.PerformClick()
                    ElseIf Callavia.Variables_Generales.Respuesta(0) = "Insumo" Then
                        ' Fun_Verificar_Consulta returns a count for the query in Instruccion.
                        ' Zero means no supply already has the new name, and only then do the
                        ' renames run.
                        Instruccion = "SELECT Count(Insumo) FROM Insumos WHERE Insumo = '" & Nuevo & "'"
                        Dim Existe_Insumo As Integer = Fun_Verificar_Consulta("Datos")
                        If Existe_Insumo = 0 Then
                            'Insumos
                            Instruccion = "UPDATE Insumos SET "
                            Instruccion += "Insumo = '" & Nuevo & "' "
                            Instruccion += "WHERE Insumo = '" & Actual & "'"
                            Fun_Ejecutar_Consulta("Datos")


                            'Insumos Asignados
                            Instruccion = "UPDATE Insumos_Asignados SET "
                            Instruccion += "Insumo = '" & Nuevo & "' "
                            Instruccion += "WHERE Insumo = '" & Actual & "'"
                            Fun_Ejecutar_Consulta("Datos")


                            'Configuracion_Inventario
                            Instruccion = "UPDATE Configuracion_Inventario SET "
                            Instruccion += "Insumo = '" & Nuevo & "' "
                            Instruccion += "WHERE Insumo = '" & Actual & "'"
                            Fun_Ejecutar_Consulta("Datos")

                            'Movimientos_Inventario
                            Instruccion = "UPDATE Movimientos_Inventario SET "
                            Instruccion += "Insumo = '" & Nuevo & "' "
                            Instruccion += "WHERE Insumo = '" & Actual & "'"
                            Fun_Ejecutar_Consulta("Registros")
                            MsgBox("Datos modificados correctamente", MsgBoxStyle.Information, Nombre_Empresa)
                            Cerrar.PerformClick()
                        Else
                            ' The supply name is taken: nothing is updated, and the form stays
                            ' open with focus back on the new-value box.
                            MsgBox("Estas ingresando un insumo que ya existe en el sistema", MsgBoxStyle.Critical, Nombre_Empresa)
                            Txt_Nuevo.Focus()
                            Exit Sub
                        End If
                    End If
                Catch ex As Exception
                    ' Any exception raised in the branches above lands here. The form stays open,
                    ' and the generic message covers both duplicates and other failures.
                    MsgBox("Estas ingresando un dato repetido o erroneo", MsgBoxStyle.Critical, Nombre_Empresa)
                    Txt_Nuevo.Focus()
                End Try
            Else
                Cerrar.PerformClick()
            End If
        Else
            ' An empty or unchanged value keeps the form open and only reports the problem.
            Txt_Nuevo.Focus()
            MsgBox("Estas ingresando un dato repetido o erroneo", MsgBoxStyle.Critical, Nombre_Empresa)
        End If
    End Sub

    ''' <summary>
    ''' Respuesta slots 0 to 2 are cleared so the next opening of this or another form does not
    ''' inherit the mode or value. Every successful path and the No answer close through this
    ''' handler via PerformClick.
    ''' </summary>
    Private Sub Cerrar_Click(sender As Object, e As EventArgs) Handles Cerrar.Click
        Callavia.Variables_Generales.Respuesta(0) = Nothing
        Callavia.Variables_Generales.Respuesta(1) = Nothing
        Callavia.Variables_Generales.Respuesta(2) = Nothing
        Me.Close()
        ' Dispose after Close means the form instance cannot be shown again. A new one is needed
        ' for the next edit.
        Me.Dispose()
    End Sub

    Private Sub Text_Enter_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Txt_Nuevo.KeyPress, Txt_Actual.KeyPress
        ' Enter-key handling for both text boxes is delegated to the shared Fun_Boton_Enter, with
        ' Nothing as its third argument.
        Fun_Boton_Enter(sender, e, Nothing)
    End Sub

    Private Sub MiTextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles Txt_Nuevo.KeyDown, Txt_Actual.KeyDown
        ' Arrow-key handling is delegated to Fun_Felchas_Direccion, with this form passed as the
        ' container.
        Fun_Felchas_Direccion(sender, e, Me)
    End Sub

End Class
