Imports System.Collections.Generic
Imports System.Data.SQLite
Imports System.Text.RegularExpressions

''' <summary>
''' Esquema canónico de callavia.db (V1.5). ApplySchema crea lo que falta (tablas, columnas,
''' índices, vista y métodos de pago iniciales) y nunca borra datos: se llama en cada apertura.
''' </summary>
Public NotInheritable Class CallaviaSQLiteSchema

    ''' <summary>
    ''' Only Shared members are exposed, so the private constructor keeps the class from being
    ''' instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ' Un CREATE por tabla. La unicidad va en Indices para que también se aplique a tablas
    ' creadas antes con otra forma; las columnas que falten se agregan con ALTER TABLE.
    Private Shared ReadOnly Tablas As String() = {
"CREATE TABLE IF NOT EXISTS categorias (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    nombre TEXT,
    rol TEXT DEFAULT 'seccion',
    tipo TEXT,
    impresora TEXT,
    orden_ux INTEGER DEFAULT 99,
    color TEXT,
    icono TEXT,
    activo INTEGER DEFAULT 1
)",
"CREATE TABLE IF NOT EXISTS productos (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    nombre TEXT,
    codigo TEXT,
    categoria_id INTEGER,
    precio REAL,
    precio_2 REAL,
    precio_3 REAL,
    inventario REAL DEFAULT 0,
    inventario_directo INTEGER DEFAULT 0,
    costo REAL,
    activo INTEGER NOT NULL DEFAULT 1,
    es_vendible INTEGER NOT NULL DEFAULT 1,
    seccion_id INTEGER,
    grupo_id INTEGER,
    grupo TEXT,
    estado TEXT,
    sync_uuid TEXT,
    updated_at TEXT
)",
"CREATE TABLE IF NOT EXISTS producto_categorias (
    producto_id INTEGER,
    categoria_id INTEGER
)",
"CREATE TABLE IF NOT EXISTS insumos (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    nombre TEXT,
    costo REAL,
    inventario REAL DEFAULT 0,
    inventariable INTEGER DEFAULT 1,
    grupo TEXT,
    grupo_id INTEGER,
    fecha_ingreso TEXT,
    activo INTEGER DEFAULT 1,
    cantidad_por_unidad REAL,
    umbral_discrepancia_cantidad REAL,
    unidad_conteo TEXT,
    sub_estados_config TEXT,
    sync_uuid TEXT,
    updated_at TEXT
)",
"CREATE TABLE IF NOT EXISTS recetas (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    producto_id INTEGER,
    insumo_id INTEGER,
    subproducto_id INTEGER,
    cantidad REAL,
    notas TEXT
)",
"CREATE TABLE IF NOT EXISTS configuracion_empaque (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    producto_id INTEGER,
    insumo_id INTEGER,
    cantidad REAL,
    tipo TEXT
)",
"CREATE TABLE IF NOT EXISTS mesas (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    producto_id INTEGER,
    nombre_producto TEXT,
    cantidad REAL,
    precio REAL,
    total REAL,
    mesa TEXT,
    estado TEXT,
    hora TEXT,
    tipo TEXT,
    usuario TEXT,
    nota TEXT
)",
"CREATE TABLE IF NOT EXISTS movimientos_inventario (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    insumo_id INTEGER,
    tipo TEXT,
    cantidad REAL,
    fecha TEXT,
    hora TEXT,
    usuario_id INTEGER,
    nota TEXT,
    venta_id INTEGER,
    compra_id INTEGER,
    egreso_id INTEGER,
    stock_aplicado INTEGER,
    sync_id TEXT,
    business_id TEXT,
    factura_item_id TEXT,
    precio_unitario REAL,
    costo_total REAL,
    es_inventariable INTEGER,
    raw_json TEXT,
    sync_source TEXT,
    synced_at TEXT,
    legacy_access_id INTEGER,
    _temp_insumo_nombre TEXT
)",
"CREATE TABLE IF NOT EXISTS verificacion_inventario (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    insumo_id INTEGER,
    nombre_insumo TEXT,
    inventario_sistema REAL,
    inventario_fisico REAL,
    ajuste_entrada REAL,
    ajuste_dano REAL,
    tipo TEXT,
    fecha TEXT,
    hora TEXT,
    modo TEXT,
    numero INTEGER,
    usuario_id INTEGER,
    usuario TEXT
)",
"CREATE TABLE IF NOT EXISTS verificacion_config (
    id INTEGER PRIMARY KEY,
    tipo_conteo INTEGER
)",
"CREATE TABLE IF NOT EXISTS articulos_alquiler (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    codigo TEXT,
    nombre TEXT,
    cantidad_total REAL,
    disponible REAL,
    costo_alquiler REAL,
    periodo TEXT,
    activo TEXT DEFAULT 'Si'
)",
"CREATE TABLE IF NOT EXISTS usuarios (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    nombre TEXT,
    contraseña TEXT,
    rol TEXT,
    permisos TEXT,
    activo TEXT DEFAULT 'Si',
    nombre_completo TEXT,
    email TEXT,
    documento TEXT,
    cargo TEXT,
    telefono TEXT,
    cumpleanos TEXT,
    pin_hash TEXT,
    colaborador_uuid TEXT,
    grupo_conteo_id INTEGER,
    grupo_conteo_reemplazo_id INTEGER,
    Visualizar_Totales TEXT,
    Visualizar_Costos TEXT,
    Visualizar_Arqueo TEXT,
    Historial_Arqueo TEXT,
    Modificar_Arqueos TEXT,
    Modificar_Facturas TEXT,
    Historial_Facturas TEXT,
    Modificar_Egresos TEXT,
    Historial_Egresos TEXT,
    Ajustes_Ventas TEXT,
    Ajustes_Inventario TEXT,
    Modificar_Productos TEXT,
    Modificar_Asignaciones TEXT
)",
"CREATE TABLE IF NOT EXISTS clientes (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    nombre TEXT,
    telefono TEXT,
    direccion TEXT,
    identificacion TEXT,
    anexo TEXT,
    correo TEXT,
    cumpleanos TEXT,
    nota TEXT,
    ultima_compra TEXT,
    primera_compra TEXT,
    total_compras INTEGER,
    activo INTEGER DEFAULT 1,
    created_at TEXT DEFAULT (datetime('now','localtime'))
)",
"CREATE TABLE IF NOT EXISTS proveedores (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    nombre TEXT,
    contacto TEXT,
    telefono TEXT,
    email TEXT,
    direccion TEXT,
    nit TEXT,
    notas TEXT,
    activo INTEGER DEFAULT 1,
    sync_id TEXT,
    updated_at TEXT
)",
"CREATE TABLE IF NOT EXISTS configuracion (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    clave TEXT NOT NULL,
    valor TEXT,
    tipo TEXT,
    descripcion TEXT,
    fecha_actualizacion TEXT,
    usuario_actualizacion TEXT
)",
"CREATE TABLE IF NOT EXISTS permisos_v15 (
    codigo TEXT PRIMARY KEY,
    rol_minimo TEXT
)",
"CREATE TABLE IF NOT EXISTS metodos_pago (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    nombre TEXT,
    tipo TEXT,
    activo INTEGER DEFAULT 1
)",
"CREATE TABLE IF NOT EXISTS sync_control (
    tabla TEXT PRIMARY KEY,
    ultima_sync TEXT,
    estado TEXT
)",
"CREATE TABLE IF NOT EXISTS ventas (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    fecha TEXT,
    hora TEXT,
    usuario_id INTEGER,
    cliente_id INTEGER,
    subtotal REAL,
    propina REAL DEFAULT 0,
    total REAL,
    medio_pago TEXT,
    estado TEXT,
    nota TEXT,
    tipo TEXT,
    mesa_numero INTEGER,
    numero_factura INTEGER,
    legacy_access_id INTEGER,
    sync_id TEXT
)",
"CREATE TABLE IF NOT EXISTS venta_detalle (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    venta_id INTEGER NOT NULL,
    producto_id INTEGER,
    nombre_producto TEXT,
    cantidad REAL,
    precio_unitario REAL,
    total REAL,
    nota TEXT
)",
"CREATE TABLE IF NOT EXISTS venta_pagos (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    venta_id INTEGER,
    medio TEXT,
    monto REAL,
    fecha TEXT,
    origen TEXT,
    sync_id TEXT,
    created_at TEXT DEFAULT (datetime('now','localtime'))
)",
"CREATE TABLE IF NOT EXISTS venta_metodo_historial (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    venta_id INTEGER,
    metodo_anterior TEXT,
    metodo_nuevo TEXT,
    motivo TEXT,
    usuario_id INTEGER,
    ip_origen TEXT,
    fecha_cambio TEXT DEFAULT (datetime('now','localtime'))
)",
"CREATE TABLE IF NOT EXISTS creditos (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    fecha TEXT,
    hora TEXT,
    monto REAL,
    cantidad REAL,
    estado TEXT,
    cliente_id INTEGER,
    usuario_id INTEGER,
    legacy_access_id INTEGER
)",
"CREATE TABLE IF NOT EXISTS credito_abono (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    cliente_id INTEGER,
    venta_id INTEGER,
    monto REAL,
    metodo_pago TEXT,
    fecha_abono TEXT DEFAULT (datetime('now','localtime')),
    observaciones TEXT,
    usuario_id INTEGER,
    anulado INTEGER NOT NULL DEFAULT 0,
    anulado_fecha TEXT,
    anulado_usuario_id INTEGER,
    anulado_motivo TEXT
)",
"CREATE TABLE IF NOT EXISTS pedidos (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    mesa_numero INTEGER,
    tipo TEXT,
    fecha TEXT NOT NULL,
    hora TEXT,
    usuario_panel TEXT,
    estado TEXT DEFAULT 'nuevo',
    notas TEXT,
    sync_id TEXT,
    created_at TEXT DEFAULT (datetime('now','localtime')),
    updated_at TEXT DEFAULT (datetime('now','localtime')),
    origen TEXT,
    subtotal REAL,
    total REAL,
    abierta_at TEXT,
    tipo_servicio TEXT
)",
"CREATE TABLE IF NOT EXISTS pedido_detalle (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    pedido_id INTEGER NOT NULL REFERENCES pedidos(id) ON DELETE CASCADE,
    producto_id INTEGER,
    nombre_producto TEXT,
    cantidad REAL DEFAULT 1,
    precio REAL DEFAULT 0,
    notas TEXT,
    estado_linea TEXT,
    hora TEXT,
    impreso_at TEXT
)",
"CREATE TABLE IF NOT EXISTS salon_mesas (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    numero INTEGER NOT NULL,
    etiqueta TEXT,
    estado TEXT DEFAULT 'libre',
    pedido_id INTEGER,
    cliente_id INTEGER,
    abierta_at TEXT,
    reserva_hora TEXT,
    reserva_nombre TEXT,
    activo INTEGER DEFAULT 1,
    updated_at TEXT
)",
"CREATE TABLE IF NOT EXISTS comanda_log (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    estampa TEXT,
    lineas_json TEXT,
    total_estimado REAL,
    usuario_id INTEGER,
    mesa_numero INTEGER,
    tipo TEXT,
    es_adicion INTEGER,
    estado TEXT,
    venta_id INTEGER,
    eliminado_motivo TEXT,
    eliminado_usuario_id INTEGER,
    eliminado_at TEXT
)",
"CREATE TABLE IF NOT EXISTS domicilios (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    fecha TEXT,
    hora TEXT,
    usuario TEXT,
    concepto TEXT,
    detalle TEXT,
    valor REAL,
    nota TEXT,
    tipo_cliente TEXT,
    id_cliente TEXT,
    cliente_id INTEGER
)",
"CREATE TABLE IF NOT EXISTS egresos (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    fecha TEXT,
    hora TEXT,
    concepto TEXT,
    subtotal REAL,
    impuesto REAL,
    total REAL,
    metodo_pago TEXT,
    usuario_id INTEGER,
    proveedor_id INTEGER,
    factura_id TEXT,
    fecha_operativa TEXT,
    numero_factura TEXT,
    raw_json TEXT,
    confianza_ocr REAL,
    business_id TEXT,
    sync_id TEXT,
    sync_source TEXT,
    synced_at TEXT,
    anulado INTEGER NOT NULL DEFAULT 0,
    anulado_fecha TEXT,
    anulado_usuario_id INTEGER,
    anulado_motivo TEXT,
    legacy_access_id INTEGER
)",
"CREATE TABLE IF NOT EXISTS egreso_items (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    egreso_id INTEGER NOT NULL,
    orden INTEGER NOT NULL DEFAULT 0,
    concepto TEXT,
    cantidad REAL,
    valor_unitario REAL,
    subtotal REAL GENERATED ALWAYS AS (cantidad * valor_unitario) VIRTUAL,
    insumo_id INTEGER,
    usuario_id INTEGER,
    sync_id TEXT
)",
"CREATE TABLE IF NOT EXISTS rubros_egreso (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    nombre TEXT,
    tipo TEXT,
    activo INTEGER DEFAULT 1,
    legacy_access_id INTEGER
)",
"CREATE TABLE IF NOT EXISTS arqueos (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    fecha TEXT,
    hora TEXT,
    usuario_id INTEGER,
    caja TEXT,
    saldo_inicial REAL,
    total_ingresos REAL,
    total_egresos REAL,
    saldo_final REAL,
    diferencia REAL,
    sync_id TEXT,
    legacy_access_id INTEGER
)",
"CREATE TABLE IF NOT EXISTS arqueo_detalle (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    arqueo_id INTEGER,
    medio TEXT,
    monto REAL
)",
"CREATE TABLE IF NOT EXISTS arqueo_billetes (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    arqueo_id INTEGER,
    denominacion REAL,
    cantidad INTEGER
)",
"CREATE TABLE IF NOT EXISTS compras (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    proveedor_id INTEGER,
    fecha TEXT,
    fecha_vencimiento TEXT,
    total REAL DEFAULT 0,
    monto_pagado REAL NOT NULL DEFAULT 0,
    estado TEXT DEFAULT 'pendiente',
    numero_factura TEXT,
    notas TEXT,
    usuario_id INTEGER,
    metodo_pago TEXT,
    updated_at TEXT
)",
"CREATE TABLE IF NOT EXISTS compra_detalle (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    compra_id INTEGER,
    insumo_id INTEGER,
    descripcion TEXT,
    cantidad REAL,
    precio_unitario REAL,
    total REAL
)",
"CREATE TABLE IF NOT EXISTS compra_pagos (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    compra_id INTEGER,
    fecha TEXT,
    monto REAL,
    metodo TEXT,
    referencia TEXT,
    notas TEXT
)",
"CREATE TABLE IF NOT EXISTS capacitacion_pensum (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    code TEXT,
    nombre TEXT,
    skill_codes TEXT,
    activo INTEGER DEFAULT 1,
    updated_at TEXT
)",
"CREATE TABLE IF NOT EXISTS capacitacion_temas (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    code TEXT,
    skill_code TEXT,
    categoria TEXT,
    nombre TEXT,
    resumen_material TEXT,
    fuentes TEXT,
    prereq_code TEXT,
    orden INTEGER,
    question_count INTEGER,
    activo INTEGER DEFAULT 1,
    applies_to TEXT DEFAULT 'all',
    updated_at TEXT
)",
"CREATE TABLE IF NOT EXISTS capacitacion_preguntas (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    code TEXT,
    panel_id TEXT,
    categoria TEXT,
    texto TEXT,
    opciones TEXT,
    correcta INTEGER,
    dificultad TEXT,
    explicacion TEXT,
    activo INTEGER DEFAULT 1,
    updated_at TEXT
)",
"CREATE TABLE IF NOT EXISTS capacitacion_progreso (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    colaborador_doc TEXT,
    colaborador_nombre TEXT,
    question_code TEXT,
    es_correcta INTEGER,
    contexto TEXT,
    sync_estado TEXT DEFAULT 'pendiente',
    enviado_at TEXT,
    created_at TEXT DEFAULT (datetime('now','localtime'))
)"
    }

    ''' <summary>
    ''' These run after every table and its columns exist, each through Ejecutar, so one index that
    ''' cannot be built does not stop the others. The unique indexes on sync_id still allow many
    ''' rows with a NULL sync_id, because SQLite treats NULLs as distinct in a unique index; only
    ''' repeated non-NULL values clash. If a table already holds such duplicates, that CREATE UNIQUE
    ''' INDEX fails, is skipped, and is tried again on the next ApplySchema call.
    ''' ux_salon_mesas_numero lets each table number appear at most once.
    ''' </summary>
    Private Shared ReadOnly Indices As String() = {
        "CREATE UNIQUE INDEX IF NOT EXISTS ux_configuracion_clave ON configuracion(clave)",
        "CREATE UNIQUE INDEX IF NOT EXISTS ux_ventas_sync_id ON ventas(sync_id)",
        "CREATE UNIQUE INDEX IF NOT EXISTS ux_venta_pagos_sync_id ON venta_pagos(sync_id)",
        "CREATE UNIQUE INDEX IF NOT EXISTS ux_egresos_sync_id ON egresos(sync_id)",
        "CREATE UNIQUE INDEX IF NOT EXISTS ux_egreso_items_sync_id ON egreso_items(sync_id)",
        "CREATE UNIQUE INDEX IF NOT EXISTS ux_movimientos_inventario_sync_id ON movimientos_inventario(sync_id)",
        "CREATE UNIQUE INDEX IF NOT EXISTS ux_arqueos_sync_id ON arqueos(sync_id)",
        "CREATE UNIQUE INDEX IF NOT EXISTS ux_pedidos_sync_id ON pedidos(sync_id)",
        "CREATE UNIQUE INDEX IF NOT EXISTS ux_salon_mesas_numero ON salon_mesas(numero)",
        "CREATE UNIQUE INDEX IF NOT EXISTS ux_capacitacion_pensum_code ON capacitacion_pensum(code)",
        "CREATE UNIQUE INDEX IF NOT EXISTS ux_capacitacion_temas_code ON capacitacion_temas(code)",
        "CREATE UNIQUE INDEX IF NOT EXISTS ux_capacitacion_preguntas_code ON capacitacion_preguntas(code)",
        "CREATE INDEX IF NOT EXISTS ix_productos_nombre ON productos(nombre)",
        "CREATE INDEX IF NOT EXISTS ix_insumos_nombre ON insumos(nombre)",
        "CREATE INDEX IF NOT EXISTS ix_producto_categorias ON producto_categorias(producto_id, categoria_id)",
        "CREATE INDEX IF NOT EXISTS ix_recetas_producto ON recetas(producto_id)",
        "CREATE INDEX IF NOT EXISTS ix_movimientos_insumo_fecha ON movimientos_inventario(insumo_id, fecha)",
        "CREATE INDEX IF NOT EXISTS ix_ventas_fecha ON ventas(fecha)",
        "CREATE INDEX IF NOT EXISTS ix_ventas_cliente ON ventas(cliente_id)",
        "CREATE INDEX IF NOT EXISTS ix_ventas_legacy ON ventas(legacy_access_id)",
        "CREATE INDEX IF NOT EXISTS ix_venta_detalle_venta ON venta_detalle(venta_id)",
        "CREATE INDEX IF NOT EXISTS ix_venta_pagos_venta ON venta_pagos(venta_id)",
        "CREATE INDEX IF NOT EXISTS ix_egresos_fecha ON egresos(fecha)",
        "CREATE INDEX IF NOT EXISTS ix_egreso_items_egreso ON egreso_items(egreso_id)",
        "CREATE INDEX IF NOT EXISTS ix_credito_abono_cliente ON credito_abono(cliente_id)",
        "CREATE INDEX IF NOT EXISTS ix_clientes_nombre ON clientes(nombre)",
        "CREATE INDEX IF NOT EXISTS ix_clientes_telefono ON clientes(telefono)",
        "CREATE INDEX IF NOT EXISTS ix_usuarios_documento ON usuarios(documento)",
        "CREATE INDEX IF NOT EXISTS ix_arqueo_detalle_arqueo ON arqueo_detalle(arqueo_id)",
        "CREATE INDEX IF NOT EXISTS ix_arqueo_billetes_arqueo ON arqueo_billetes(arqueo_id)"
    }

    ' Saldo por cliente: ventas a crédito (incluye las 'Pagada' migradas de Access) menos abonos vigentes.
    Private Const VistaClienteCredito As String =
"CREATE VIEW IF NOT EXISTS cliente_credito_view AS
SELECT c.id AS cliente_id, c.nombre, c.telefono,
       COALESCE(f.total, 0) AS total_facturado,
       COALESCE(a.total, 0) AS total_abonado,
       COALESCE(f.total, 0) - COALESCE(a.total, 0) AS saldo_pendiente,
       COALESCE(f.n, 0) AS facturas_credito,
       f.ultima AS ultima_factura_fecha
FROM clientes c
LEFT JOIN (SELECT cliente_id, SUM(total) AS total, COUNT(*) AS n, MAX(fecha) AS ultima FROM ventas
           WHERE lower(COALESCE(estado,'')) IN ('credito','pendiente_pago','pagada') GROUP BY cliente_id) f ON f.cliente_id = c.id
LEFT JOIN (SELECT ab.cliente_id, SUM(ab.monto) AS total FROM credito_abono ab LEFT JOIN ventas v ON v.id = ab.venta_id
           WHERE ab.anulado = 0 AND (ab.venta_id IS NULL OR lower(COALESCE(v.estado,'')) IN ('credito','pendiente_pago','pagada'))
           GROUP BY ab.cliente_id) a ON a.cliente_id = c.id
WHERE f.cliente_id IS NOT NULL OR a.cliente_id IS NOT NULL"

    ''' <summary>
    ''' Every step is conditional (IF NOT EXISTS, missing columns only, seed only into an empty
    ''' table), so calling it on each open adds nothing once the database is current. The order
    ''' matters. Each table is created and completed before the next one. All indexes come after
    ''' every table, so the columns they name exist. The view follows the tables it reads, and the
    ''' payment-method seed comes last.
    ''' </summary>
    Public Shared Sub ApplySchema(conn As SQLiteConnection)
        For Each ddl In Tablas
            ' The CREATE runs directly instead of through Ejecutar, so if it fails the exception
            ' leaves ApplySchema and none of the later tables, indexes, view or seed are applied.
            Using cmd As New SQLiteCommand(ddl, conn)
                cmd.ExecuteNonQuery()
            End Using
            ' On a table just created every column already exists and nothing is added; on a table
            ' created earlier with fewer columns, the missing ones are appended with ALTER TABLE.
            CompletarColumnas(conn, ddl)
        Next
        For Each idx In Indices
            Ejecutar(conn, idx)
        Next
        ' Because of IF NOT EXISTS, an existing cliente_credito_view keeps its old definition.
        ' Example: a client with sales of 100 ('Credito') and 30 ('pagada') has a live abono of 50
        ' and an annulled one of 20. The view gives total_facturado 130, total_abonado 50,
        ' saldo_pendiente 80 and facturas_credito 2. The estado match is lowercased. An abono tied
        ' to a sale in another state is not counted, one with no venta_id is, and clients with
        ' neither sales nor abonos are left out.
        Ejecutar(conn, VistaClienteCredito)

        ' Seeding happens only while metodos_pago is empty: any row, active or not, skips it, so
        ' methods that were removed or renamed are not recreated unless the table is emptied
        ' completely.
        Using cmd As New SQLiteCommand("SELECT COUNT(*) FROM metodos_pago", conn)
            If Convert.ToInt64(cmd.ExecuteScalar()) > 0 Then Return
        End Using
        ' Each pair is nombre and tipo; Transferencia, Banco, Nequi and Daviplata all store tipo
        ' 'transferencia'.
        Dim semilla As String()() = {New String() {"Efectivo", "efectivo"}, New String() {"Transferencia", "transferencia"},
                                     New String() {"Crédito", "credito"}, New String() {"Múltiple", "multiple"},
                                     New String() {"Banco", "transferencia"}, New String() {"Nequi", "transferencia"}, New String() {"Daviplata", "transferencia"}}
        For Each mp In semilla
            ' Inserts run one by one without a transaction; a failure partway keeps the rows
            ' already inserted, and because the table is then non-empty the rest are never added
            ' on later calls.
            Using cmd As New SQLiteCommand("INSERT INTO metodos_pago (nombre, tipo, activo) VALUES (@n, @t, 1)", conn)
                cmd.Parameters.AddWithValue("@n", mp(0))
                cmd.Parameters.AddWithValue("@t", mp(1))
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ' Agrega a una tabla existente las columnas del CREATE que le falten. ALTER TABLE no admite
    ' PRIMARY KEY, UNIQUE ni DEFAULT no constante, y NOT NULL solo con DEFAULT.
    Private Shared Sub CompletarColumnas(conn As SQLiteConnection, ddl As String)
        ' Singleline lets the dot span newlines, and the greedy group 2 runs to the last ')' of
        ' the statement. Inner parentheses such as DEFAULT (datetime(...)) or GENERATED ALWAYS AS
        ' (...) therefore stay inside the column list. A DDL string not shaped like those in
        ' Tablas does not match and is ignored.
        Dim m = Regex.Match(ddl, "^CREATE TABLE IF NOT EXISTS (\w+) \((.*)\)$", RegexOptions.Singleline)
        If Not m.Success Then Return
        Dim tabla = m.Groups(1).Value
        ' Case-insensitive because SQLite column names are, so an existing column named Email
        ' counts as email.
        Dim existentes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Try
            ' table_xinfo also lists hidden and generated columns, unlike table_info, so the
            ' generated subtotal of egreso_items counts as existing and is not added again.
            Using cmd As New SQLiteCommand("PRAGMA table_xinfo([" & tabla & "])", conn)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        existentes.Add(rd("name").ToString())
                    End While
                End Using
            End Using
        Catch
            ' An error reading the column list skips column completion for this table only;
            ' ApplySchema goes on with the next table.
            Return
        End Try
        ' Each column sits on its own line ending in a comma. Splitting on a comma followed by a
        ' line break therefore separates the columns. Commas inside a line, as in
        ' datetime('now','localtime'), are left alone, and both CRLF and LF text work. The first
        ' and last pieces carry the newline after '(' and before ')', which Trim removes.
        For Each linea In m.Groups(2).Value.Split({"," & vbLf, "," & vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim def = linea.Trim()
            ' The column name is the text before the first space, e.g. 'precio_2' from 'precio_2
            ' REAL'.
            Dim columna = def.Split(" "c)(0)
            ' The PRIMARY KEY line is skipped because ALTER TABLE cannot add a key column.
            If existentes.Contains(columna) OrElse def.Contains("PRIMARY KEY") Then Continue For
            ' A datetime default is not constant, so it is dropped. 'created_at TEXT DEFAULT
            ' (datetime('now','localtime'))' is added as 'created_at TEXT'. Existing rows get NULL
            ' there, and later inserts into that table get no default either.
            def = Regex.Replace(def, " DEFAULT \(datetime\([^)]*\)\)", "")
            ' NOT NULL is kept only with a constant default, since ALTER TABLE rejects NOT NULL
            ' without one: 'anulado INTEGER NOT NULL DEFAULT 0' is added unchanged, 'venta_id
            ' INTEGER NOT NULL' becomes 'venta_id INTEGER'.
            If Not def.Contains(" DEFAULT ") Then def = def.Replace(" NOT NULL", "")
            ' Runs through Ejecutar, so a column SQLite refuses to add is skipped and the
            ' remaining ones are still tried.
            Ejecutar(conn, "ALTER TABLE [" & tabla & "] ADD COLUMN " & def)
        Next
    End Sub

    ''' <summary>
    ''' Any exception is swallowed and the caller gets no signal, so this is only for statements
    ''' whose failure may be ignored.
    ''' </summary>
    Private Shared Sub Ejecutar(conn As SQLiteConnection, sql As String)
        Try
            Using cmd As New SQLiteCommand(sql, conn)
                cmd.ExecuteNonQuery()
            End Using
        Catch
            ' Una sentencia que falla (p. ej. un índice único sobre duplicados heredados) no detiene el resto.
        End Try
    End Sub

    ''' <summary>Tabla de Access → tabla de callavia.db. Las tablas ausentes conservan su nombre.</summary>
    Public Shared Function GetAccessToSQLiteTableMap() As Dictionary(Of String, String)
        ' Keys are compared case-insensitively, so 'productos' or 'PRODUCTOS' find the same entry;
        ' a new Dictionary is built on each call.
        Return New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"Grupos_Productos", "categorias"},
            {"Productos", "productos"},
            {"Insumos", "insumos"},
            {"Insumos_Asignados", "recetas"},
            {"Usuarios", "usuarios"},
            {"Configuracion_Inventario", "configuracion_empaque"},
            {"Configuracion_Sistema", "configuracion"},
            {"Mesa", "mesas"},
            {"Domicilios", "domicilios"},
            {"Ingresos", "ventas"},
            {"Egresos", "egresos"},
            {"Creditos", "creditos"},
            {"Arqueo", "arqueos"},
            {"Verificacion_Inventario", "verificacion_inventario"},
            {"Movimientos_Inventario", "movimientos_inventario"},
            {"Rubros", "rubros_egreso"}
        }
    End Function

    ''' <summary>
    ''' configuracion_empaque migrado de Access trae nombres (Item = producto, Insumo = insumo) en
    ''' producto_id/insumo_id: se cambian por los ids y se borran las filas sin coincidencia.
    ''' No lanza excepciones.
    ''' </summary>
    Public Shared Sub ResolveEmpaqueReferences(conn As SQLiteConnection)
        ' Every row to fix is read first and the reader closed; then all updates and the cleanup
        ' delete run inside one transaction. The empty Catch means a failure at any step leaves
        ' nothing behind but the rollback.
        Try
            ' Both maps are built before the scan and matched trimmed and case-insensitively, so '
            ' hamburguesa ' in a row matches a producto named 'Hamburguesa'.
            Dim productos = MapaNombreId(conn, "productos")
            Dim insumos = MapaNombreId(conn, "insumos")
            Dim filas As New List(Of Object())
            ' Only rows where either column still holds text are read. CAST ... AS TEXT returns a
            ' numeric id as text, e.g. 5 as '5'. When it is written back to the INTEGER column,
            ' SQLite's type affinity stores it as the integer 5 again.
            Using cmd As New SQLiteCommand("SELECT id, typeof(producto_id), CAST(producto_id AS TEXT), typeof(insumo_id), CAST(insumo_id AS TEXT) " &
                                           "FROM configuracion_empaque WHERE typeof(producto_id) = 'text' OR typeof(insumo_id) = 'text'", conn)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        ' Each entry holds the row id, then the resolved producto_id and
                        ' insumo_id, each a Long id, the original value or DBNull.
                        filas.Add({rd.GetValue(0), ResolverId(rd.GetString(1), rd.GetValue(2), productos), ResolverId(rd.GetString(3), rd.GetValue(4), insumos)})
                    End While
                End Using
            End Using
            ' The updates and the delete commit together; if anything throws before Commit,
            ' disposing the uncommitted transaction rolls all of it back.
            Using tx = conn.BeginTransaction()
                For Each f In filas
                    Using cmd As New SQLiteCommand("UPDATE configuracion_empaque SET producto_id = @p, insumo_id = @i WHERE id = @id", conn, tx)
                        cmd.Parameters.AddWithValue("@p", f(1))
                        cmd.Parameters.AddWithValue("@i", f(2))
                        cmd.Parameters.AddWithValue("@id", f(0))
                        cmd.ExecuteNonQuery()
                    End Using
                Next
                ' This sweeps the whole table, not just the rows updated above. Any row with a
                ' NULL producto_id or insumo_id is deleted, including rows that were already NULL.
                ' Example: a row ('Hamburguesa', 'Caja'), where Hamburguesa has id 3 and no insumo
                ' is named Caja, becomes (3, NULL) and is removed here.
                Using cmd As New SQLiteCommand("DELETE FROM configuracion_empaque WHERE producto_id IS NULL OR insumo_id IS NULL OR typeof(producto_id) = 'text' OR typeof(insumo_id) = 'text'", conn, tx)
                    cmd.ExecuteNonQuery()
                End Using
                tx.Commit()
            End Using
        Catch
        End Try
    End Sub

    Private Shared Function MapaNombreId(conn As SQLiteConnection, tabla As String) As Dictionary(Of String, Long)
        Dim mapa As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
        ' ORDER BY id with the first-wins check below means that when names clash (same text
        ' ignoring case and outer spaces), the lowest id is used. CAST lets GetString read a name
        ' stored as a number.
        Using cmd As New SQLiteCommand("SELECT id, CAST(nombre AS TEXT) FROM " & tabla & " WHERE nombre IS NOT NULL ORDER BY id", conn)
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    Dim nombre = rd.GetString(1).Trim()
                    ' Names that are empty after Trim are skipped, so a blank value never resolves
                    ' to an id.
                    If nombre.Length > 0 AndAlso Not mapa.ContainsKey(nombre) Then mapa(nombre) = rd.GetInt64(0)
                End While
            End Using
        End Using
        Return mapa
    End Function

    ' Un id ya numérico se deja; un nombre se cambia por su id, o por NULL si no existe.
    Private Shared Function ResolverId(tipo As String, valor As Object, mapa As Dictionary(Of String, Long)) As Object
        ' Examples: ('text', 'Caja', map with Caja → 12) returns 12; ('text', 'Tapa', no match)
        ' returns DBNull; ('integer', '5') returns '5' unchanged; a NULL value returns DBNull
        ' whatever its type.
        If IsDBNull(valor) Then Return DBNull.Value
        If tipo <> "text" Then Return valor
        Dim id As Long
        If mapa.TryGetValue(valor.ToString().Trim(), id) Then Return id
        Return DBNull.Value
    End Function

    ''' <summary>Tablas de catálogo que SyncAllToPostgres sube completas; las financieras van por SyncFinanciero.</summary>
    Public Shared Function GetSyncableTableNames() As String()
        ' A new array is returned on each call, so a caller that changes it does not affect later
        ' calls.
        Return {"categorias", "productos", "producto_categorias", "insumos", "recetas", "configuracion_empaque", "mesas"}
    End Function
End Class
