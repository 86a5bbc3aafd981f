' Keeps connection settings for two Firebase realtime databases, each with its own secret and base
' path, plus one client field per database that starts as Nothing.
Imports System.Data.SQLite
Imports System.Management
Imports FireSharp.Config
Imports FireSharp.Interfaces
Imports FireSharp.Response
Imports Newtonsoft.Json

Partial Module Funciones

    Private Conexion_Firebase_Configuracion As New FirebaseConfig() With {.AuthSecret = "<ACTIVATIONS_AUTH_SECRET>", .BasePath = "https://activaciones-rtdb.example/"}
    Private Cuenta_FireBase_Configuracion As IFirebaseClient
    ''' <summary>
    ''' Settings for the second database, paired with Cuenta_FireBase below.
    ''' </summary>
    Private Conexion_Firebase As New FirebaseConfig() With {.AuthSecret = "<MOBILE_AUTH_SECRET>", .BasePath = "https://movil-rtdb.example/"}
    Private Cuenta_FireBase As IFirebaseClient

End Module
