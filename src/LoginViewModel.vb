Option Compare Text

Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Input

''' <summary>
''' ViewModel para el formulario de login siguiendo el patrón MVVM
''' </summary>
Public Class LoginViewModel
    Implements INotifyPropertyChanged

#Region "Campos Privados"

    Private _username As String = String.Empty
    Private _password As String = String.Empty
    Private _isLoading As Boolean = False
    Private _errorMessage As String = String.Empty
    Private _rememberMe As Boolean = False
    Private _selectedUser As User

#End Region

#Region "Propiedades Públicas"

    ''' <summary>
    ''' Nombre de usuario
    ''' </summary>
    Public Property Username As String
        Get
            Return _username
        End Get
        Set(value As String)
            If Not String.Equals(_username, value) Then
                _username = value
                OnPropertyChanged(NameOf(Username))
                ClearError()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Contraseña del usuario
    ''' </summary>
    Public Property Password As String
        Get
            Return _password
        End Get
        Set(value As String)
            If Not String.Equals(_password, value) Then
                _password = value
                OnPropertyChanged(NameOf(Password))
                ClearError()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Indica si se está procesando el login
    ''' </summary>
    Public Property IsLoading As Boolean
        Get
            Return _isLoading
        End Get
        Set(value As Boolean)
            If _isLoading <> value Then
                _isLoading = value
                OnPropertyChanged(NameOf(IsLoading))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mensaje de error
    ''' </summary>
    Public Property ErrorMessage As String
        Get
            Return _errorMessage
        End Get
        Set(value As String)
            If _errorMessage <> value Then
                _errorMessage = value
                OnPropertyChanged(NameOf(ErrorMessage))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recordar credenciales
    ''' </summary>
    Public Property RememberMe As Boolean
        Get
            Return _rememberMe
        End Get
        Set(value As Boolean)
            If _rememberMe <> value Then
                _rememberMe = value
                OnPropertyChanged(NameOf(RememberMe))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Indica si el formulario es válido
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(Username) AndAlso
                   Not String.IsNullOrWhiteSpace(Password)
        End Get
    End Property

    ''' <summary>
    ''' Valida que el formulario de login sea correcto
    ''' </summary>
    Public Function IsFormValid() As Boolean
        Return Not String.IsNullOrWhiteSpace(Username) AndAlso
               Not String.IsNullOrWhiteSpace(Password)
    End Function

    ''' <summary>
    ''' Usuario seleccionado del login
    ''' </summary>
    Public Property SelectedUser As User
        Get
            Return _selectedUser
        End Get
        Set(value As User)
            _selectedUser = value
            OnPropertyChanged(NameOf(SelectedUser))
        End Set
    End Property

#End Region

#Region "Comandos"

    ''' <summary>
    ''' Comando para el login
    ''' </summary>
    Public Property LoginCommand As ICommand

    ''' <summary>
    ''' Comando para cancelar
    ''' </summary>
    Public Property CancelCommand As ICommand

#End Region

#Region "Constructores"

    ''' <summary>
    ''' Constructor sin parámetros
    ''' </summary>
    Public Sub New()
        InitializeCommands()
    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Inicializa los comandos
    ''' </summary>
    Private Sub InitializeCommands()
        LoginCommand = New RelayCommand(AddressOf ExecuteLogin, AddressOf CanExecuteLogin)
        CancelCommand = New RelayCommand(AddressOf ExecuteCancel)
    End Sub

    ''' <summary>
    ''' Ejecuta el login
    ''' </summary>
    Private Sub ExecuteLogin()
        Try
            IsLoading = True
            ErrorMessage = String.Empty

            If Not IsValid Then
                ErrorMessage = "Por favor complete todos los campos"
                Return
            End If

            ' Validar el login y autenticar al usuario
            If AuthenticateUser(Username, Password) Then
                OnLoginSuccess()
            Else
                ErrorMessage = "Usuario o contraseña incorrectos"
            End If

        Catch ex As Exception
            ErrorMessage = $"Error durante el login: {ex.Message}"
        Finally
            IsLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Verifica si puede ejecutarse el login
    ''' </summary>
    Private Function CanExecuteLogin() As Boolean
        Return IsValid AndAlso Not IsLoading
    End Function

    ''' <summary>
    ''' Ejecuta la cancelación
    ''' </summary>
    Private Sub ExecuteCancel()
        Username = String.Empty
        Password = String.Empty
        ErrorMessage = String.Empty
        RememberMe = False
    End Sub

    ''' <summary>
    ''' Autentica al usuario
    ''' </summary>
    Private Function AuthenticateUser(username As String, password As String) As Boolean
        Try
            ' Se compara con la contraseña guardada del usuario en la tabla Usuarios
            Using da As New OleDb.OleDbDataAdapter("SELECT Contraseña FROM Usuarios WHERE Nombre = ?", Conexion_Datos)
                da.SelectCommand.Parameters.AddWithValue("@Nombre", username)
                Dim tabla As New DataTable
                da.Fill(tabla)
                Return tabla.Rows.Count > 0 AndAlso PasswordHasher.VerifyPassword(password, tabla.Rows(0)("Contraseña").ToString())
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maneja el éxito del login
    ''' </summary>
    Private Sub OnLoginSuccess()
        ' Guardar credenciales si el usuario lo solicita
        If RememberMe Then
            SaveCredentials()
        End If
    End Sub

    ''' <summary>
    ''' Guarda las credenciales
    ''' </summary>
    Private Sub SaveCredentials()
    End Sub

    ''' <summary>
    ''' Limpia el mensaje de error
    ''' </summary>
    Private Sub ClearError()
        If Not String.IsNullOrEmpty(ErrorMessage) Then
            ErrorMessage = String.Empty
        End If
    End Sub

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Carga las credenciales guardadas (si las hay)
    ''' </summary>
    Public Sub LoadSavedCredentials()
    End Sub

#End Region

#Region "INotifyPropertyChanged"

    ''' <summary>
    ''' Evento de cambio de propiedades
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Notifica cambios de propiedad
    ''' </summary>
    Protected Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

End Class

''' <summary>
''' Implementación simple de RelayCommand
''' </summary>
Public Class RelayCommand
    Implements ICommand

    Private ReadOnly _execute As Action
    Private ReadOnly _canExecute As Func(Of Boolean)

    Public Sub New(execute As Action, Optional canExecute As Func(Of Boolean) = Nothing)
        _execute = execute
        _canExecute = canExecute
    End Sub

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        Return If(_canExecute?.Invoke(), True)
    End Function

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        _execute?.Invoke()
    End Sub

End Class
