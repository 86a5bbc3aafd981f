' Stand-in for FireSharp (Firebase Realtime Database client): FirebaseConfig, IFirebaseClient,
' FirebaseClient and FirebaseResponse, with only the members Callavia calls. No Firebase server can be
' had here, so each database (one per BasePath) is a JSON tree kept in a local file.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace Global.FireSharp.Config
    Public Class FirebaseConfig
        ''' <summary>
        ''' AuthSecret is never read in this stub, whereas FireSharp sends it with every request to
        ''' authorize access to the database.
        ''' </summary>
        Public Property AuthSecret As String
        Public Property BasePath As String
    End Class
End Namespace

Namespace Global.FireSharp.Response
    ''' <summary>
    ''' This stub's response carries only the body text, with no status code, unlike FireSharp's
    ''' FirebaseResponse.
    ''' </summary>
    Public Class FirebaseResponse
        Public ReadOnly Property Body As String

        Public Sub New(body As String)
            Me.Body = body
        End Sub

        Public Function ResultAs(Of T)() As T
            Return JsonConvert.DeserializeObject(Of T)(Body)
        End Function
    End Class
End Namespace

Namespace Global.FireSharp.Interfaces
    Public Interface IFirebaseClient
        Function [Get](path As String) As FireSharp.Response.FirebaseResponse
        Function [Set](Of T)(path As String, data As T) As FireSharp.Response.FirebaseResponse
        Function Update(Of T)(path As String, data As T) As FireSharp.Response.FirebaseResponse
        Function Delete(path As String) As FireSharp.Response.FirebaseResponse
    End Interface
End Namespace

Namespace Global.FireSharp
    Public Class FirebaseClient
        Implements FireSharp.Interfaces.IFirebaseClient

        Private Shared ReadOnly Candado As New Object()
        Private ReadOnly NombreArchivo As String

        ' One file per database: the BasePath's host names it, e.g. "Firebase movil-rtdb.example.json".
        Public Sub New(config As FireSharp.Config.FirebaseConfig)
            Dim base = If(config.BasePath, "").Trim()
            Dim uri As Uri = Nothing
            If Uri.TryCreate(base, UriKind.Absolute, uri) Then base = uri.Host & uri.AbsolutePath
            base = base.Trim("/"c).Replace("/", "_")
            For Each c In IO.Path.GetInvalidFileNameChars()
                base = base.Replace(c, "_"c)
            Next
            NombreArchivo = "Firebase " & base & ".json"
        End Sub

        ' Beside the program's data (Ruta) when it is set, else beside the program.
        Private ReadOnly Property Archivo As String
            Get
                If Not String.IsNullOrEmpty(Callavia.Variables_Generales.Ruta) Then Return Callavia.Variables_Generales.Ruta & NombreArchivo
                Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, NombreArchivo)
            End Get
        End Property

        Private Shared Function Partes(path As String) As String()
            Return If(path, "").Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        ' Runs cambio over the whole tree read from the file, and writes it back when it returns True.
        Private Function Con_Arbol(cambio As Func(Of JObject, Boolean)) As Boolean
            SyncLock Candado
                For intento = 1 To 50
                    Try
                        Using fs As New IO.FileStream(Archivo, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.None)
                            Dim texto = New IO.StreamReader(fs).ReadToEnd()
                            Dim arbol = New JObject()
                            If Not String.IsNullOrWhiteSpace(texto) Then arbol = JObject.Load(New JsonTextReader(New IO.StringReader(texto)) With {.DateParseHandling = DateParseHandling.None})
                            If Not cambio(arbol) Then Return False
                            Dim bytes = Text.Encoding.UTF8.GetBytes(arbol.ToString(Formatting.None))
                            fs.SetLength(0)
                            fs.Write(bytes, 0, bytes.Length)
                            Return True
                        End Using
                    Catch ex As IO.IOException When intento < 50 AndAlso Not TypeOf ex Is IO.DirectoryNotFoundException
                        Threading.Thread.Sleep(20)
                    End Try
                Next
            End SyncLock
            Return False
        End Function

        Private Shared Function Nodo(arbol As JObject, partes As String(), crear As Boolean) As JObject
            Dim actual = arbol
            For Each p In partes
                Dim hijo = TryCast(actual(p), JObject)
                If hijo Is Nothing Then
                    If Not crear Then Return Nothing
                    hijo = New JObject()
                    actual(p) = hijo
                End If
                actual = hijo
            Next
            Return actual
        End Function

        ' As the service does, null values are not kept and empty nodes disappear.
        Private Shared Function Limpio(valor As JToken) As JToken
            If valor Is Nothing OrElse valor.Type = JTokenType.Null OrElse valor.Type = JTokenType.Undefined Then Return Nothing
            If valor.Type = JTokenType.Object Then
                Dim o As New JObject()
                For Each prop In DirectCast(valor, JObject).Properties()
                    Dim v = Limpio(prop.Value)
                    If v IsNot Nothing Then o(prop.Name) = v
                Next
                Return If(o.HasValues, o, Nothing)
            End If
            If valor.Type = JTokenType.Array Then
                Dim o As New JObject()
                Dim i = 0
                For Each item In DirectCast(valor, JArray)
                    Dim v = Limpio(item)
                    If v IsNot Nothing Then o(i.ToString()) = v
                    i += 1
                Next
                Return If(o.HasValues, o, Nothing)
            End If
            Return valor
        End Function

        Private Shared Sub Poner(arbol As JObject, partes As String(), valor As JToken)
            If partes.Length = 0 Then
                arbol.RemoveAll()
                Dim o = TryCast(valor, JObject)
                If o IsNot Nothing Then arbol.Merge(o)
                Return
            End If
            Dim padre = Nodo(arbol, partes.Take(partes.Length - 1).ToArray(), valor IsNot Nothing)
            If padre Is Nothing Then Return
            If valor Is Nothing Then
                padre.Remove(partes(partes.Length - 1))
                Podar(arbol, partes.Take(partes.Length - 1).ToArray())
            Else
                padre(partes(partes.Length - 1)) = valor
            End If
        End Sub

        Private Shared Sub Podar(arbol As JObject, partes As String())
            For n = partes.Length To 1 Step -1
                Dim o = Nodo(arbol, partes.Take(n).ToArray(), False)
                If o Is Nothing OrElse o.HasValues Then Return
                Nodo(arbol, partes.Take(n - 1).ToArray(), False).Remove(partes(n - 1))
            Next
        End Sub

        Private Shared Function A_Json(valor As JToken) As String
            If valor Is Nothing Then Return "null"
            Return valor.ToString(Formatting.None)
        End Function

        Public Function [Get](path As String) As FireSharp.Response.FirebaseResponse Implements FireSharp.Interfaces.IFirebaseClient.Get
            Dim resultado As JToken = Nothing
            Con_Arbol(Function(arbol)
                          Dim partes = FirebaseClient.Partes(path)
                          Dim actual As JToken = arbol
                          For Each p In partes
                              actual = If(TypeOf actual Is JObject, actual(p), Nothing)
                              If actual Is Nothing Then Exit For
                          Next
                          resultado = If(actual IsNot Nothing AndAlso actual.HasValues OrElse TypeOf actual Is JValue, actual.DeepClone(), Nothing)
                          Return False
                      End Function)
            Return New FireSharp.Response.FirebaseResponse(A_Json(resultado))
        End Function

        Public Function [Set](Of T)(path As String, data As T) As FireSharp.Response.FirebaseResponse Implements FireSharp.Interfaces.IFirebaseClient.Set
            Dim valor = Limpio(If(data Is Nothing, Nothing, JToken.FromObject(data)))
            Con_Arbol(Function(arbol)
                          Poner(arbol, Partes(path), valor)
                          Return True
                      End Function)
            Return New FireSharp.Response.FirebaseResponse(A_Json(valor))
        End Function

        Public Function Update(Of T)(path As String, data As T) As FireSharp.Response.FirebaseResponse Implements FireSharp.Interfaces.IFirebaseClient.Update
            Dim valor = If(data Is Nothing, Nothing, TryCast(JToken.FromObject(data), JObject))
            If valor Is Nothing Then Throw New ArgumentException("Update necesita un objeto con los campos a cambiar.")
            Con_Arbol(Function(arbol)
                          Dim partes = FirebaseClient.Partes(path)
                          For Each prop In valor.Properties()
                              Poner(arbol, partes.Concat({prop.Name}).ToArray(), Limpio(prop.Value))
                          Next
                          Return True
                      End Function)
            Return New FireSharp.Response.FirebaseResponse(A_Json(valor))
        End Function

        Public Function Delete(path As String) As FireSharp.Response.FirebaseResponse Implements FireSharp.Interfaces.IFirebaseClient.Delete
            Con_Arbol(Function(arbol)
                          Poner(arbol, Partes(path), Nothing)
                          Return True
                      End Function)
            Return New FireSharp.Response.FirebaseResponse("null")
        End Function
    End Class
End Namespace
