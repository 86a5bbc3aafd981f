Imports System.Collections.Generic
Imports System.Threading.Tasks

''' <summary>
''' Interfaz para el servicio de manejo de contraseñas
''' </summary>
Public Interface IPasswordService

    ''' <summary>
    ''' Hashea una contraseña
    ''' </summary>
    Function HashPassword(password As String) As String

    ''' <summary>
    ''' Verifica una contraseña contra un hash
    ''' </summary>
    Function VerifyPassword(password As String, hashedPassword As String) As Boolean

    ''' <summary>
    ''' Genera una contraseña aleatoria segura
    ''' </summary>
    Function GenerateRandomPassword(length As Integer, Optional includeSpecialChars As Boolean = True) As String

    ''' <summary>
    ''' Verifica la fortaleza de una contraseña
    ''' </summary>
    Function IsPasswordStrong(password As String) As Boolean

    ''' <summary>
    ''' Obtiene la puntuación de fortaleza de una contraseña (0-100)
    ''' </summary>
    Function GetPasswordStrength(password As String) As Integer

    ''' <summary>
    ''' Obtiene sugerencias para mejorar una contraseña
    ''' </summary>
    Function GetPasswordSuggestions(password As String) As List(Of String)

    ''' <summary>
    ''' Verifica si una contraseña ha sido comprometida
    ''' </summary>
    Function IsPasswordCompromisedAsync(password As String) As Task(Of Boolean)

    ''' <summary>
    ''' Actualiza el hash de una contraseña (para cambiar algoritmo)
    ''' </summary>
    Function UpgradePasswordHash(oldHash As String, password As String) As String

    ''' <summary>
    ''' Configura los requisitos de contraseña
    ''' </summary>
    Sub SetPasswordRequirements(minLength As Integer, requireUppercase As Boolean, requireLowercase As Boolean, requireNumbers As Boolean, requireSpecialChars As Boolean)

    ''' <summary>
    ''' Obtiene los requisitos actuales
    ''' </summary>
    Function GetPasswordRequirements() As Dictionary(Of String, Object)

End Interface
