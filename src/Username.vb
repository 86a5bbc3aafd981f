' Validates and normalizes user names and wraps one in an immutable value object. Create checks
' the input with IsValid and stores it trimmed and lowercased, while FromValue wraps a stored
' string as is. GetSuggestions cleans arbitrary input into candidate names. Because Option Compare
' Text is on, the "=" used by Equals and the operators compares case-insensitively, and
' GetHashCode uses matching culture options so equal names hash alike.
Option Compare Text
Imports System.Text.RegularExpressions

Public Class Username
    Private ReadOnly _value As String
    
    Public ReadOnly Property Value As String
        Get
            Return _value
        End Get
    End Property
    
    Private Sub New(value As String)
        _value = value
    End Sub
    
    Public Shared Function Create(value As String) As Username
        If Not IsValid(value) Then
            Throw New ArgumentException($"Nombre de usuario inválido: {value}")
        End If
        
        ' IsValid trims on its own, so the stored form must be trimmed here too; for example "
        ' Ana_Maria " becomes "ana_maria".
        Return New Username(value.Trim().ToLower())
    End Function
    
    ''' <summary>
    ''' Skips validation and normalization, so the stored text keeps its case; equality still
    ''' ignores case.
    ''' </summary>
    Public Shared Function FromValue(value As String) As Username
        Return New Username(value)
    End Function
    
    Public Shared Function IsValid(value As String) As Boolean
        If String.IsNullOrWhiteSpace(value) Then
            Return False
        End If
        
        Dim trimmed As String = value.Trim()
        
        ' Length is measured after trimming, so "  ab  " fails with length 2.
        If trimmed.Length < 3 OrElse trimmed.Length > 50 Then
            Return False
        End If
        
        ' Only ASCII letters, digits, "_" and "-" pass; trimming first keeps "$" from accepting a
        ' trailing newline.
        Dim pattern As String = "^[a-zA-Z0-9_-]+$"
        If Not Regex.IsMatch(trimmed, pattern) Then
            Return False
        End If
        
        ' A separator may not open or close the name, so "_ana" and "ana-" fail.
        If trimmed.StartsWith("-") OrElse trimmed.StartsWith("_") OrElse
           trimmed.EndsWith("-") OrElse trimmed.EndsWith("_") Then
            Return False
        End If
        
        ' Any two adjacent separators fail, for example "a--b" or "a_-b".
        If trimmed.Contains("--") OrElse trimmed.Contains("__") OrElse
           trimmed.Contains("-_") OrElse trimmed.Contains("_-") Then
            Return False
        End If
        
        Return True
    End Function
    
    Public Shared Function GetSuggestions(value As String) As List(Of String)
        Dim suggestions As New List(Of String)
        
        If String.IsNullOrWhiteSpace(value) Then
            Return suggestions
        End If
        
        ' Example: "--Juan..Pérez__" loses dots and the accented letter to give "--JuanPrez__",
        ' then leading and trailing separators are stripped to give "JuanPrez".
        Dim cleaned As String = Regex.Replace(value, "[^a-zA-Z0-9_-]", "")
        cleaned = Regex.Replace(cleaned, "^[-_]+|[-_]+$", "")
        ' Runs of separators collapse to one "_", so "a-_-b" becomes "a_b".
        cleaned = Regex.Replace(cleaned, "[-_]{2,}", "_")
        
        If cleaned.Length < 3 Then
            ' Very short results are padded with "x", so "!!" gives "" and then "xxx".
            cleaned = cleaned.PadRight(3, "x"c)
        End If
        
        If cleaned.Length > 50 Then
            cleaned = cleaned.Substring(0, 50)
        End If
        
        ' The cleaned base is listed only if it passes, which can fail when cutting at 50 leaves a
        ' trailing separator; the suffixed forms are added either way.
        If IsValid(cleaned) Then
            suggestions.Add(cleaned)
        End If
        
        If Not suggestions.Contains($"{cleaned}1") Then
            suggestions.Add($"{cleaned}1")
        End If

        If Not suggestions.Contains($"{cleaned}_{DateTime.Now.Year}") Then
            suggestions.Add($"{cleaned}_{DateTime.Now.Year}")
        End If
        
        Return suggestions
    End Function
    
    Public Function IsAvailable() As Boolean
        Return True
    End Function
    
    Public Function ToDisplayString() As String
        Return _value.Substring(0, 1).ToUpper() & _value.Substring(1)
    End Function
    
    Public Overrides Function ToString() As String
        Return _value
    End Function
    
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing OrElse Not TypeOf obj Is Username Then
            Return False
        End If
        
        Dim other As Username = CType(obj, Username)
        ' Under Option Compare Text this is a case-insensitive culture comparison, so "Ana" equals
        ' "ana".
        Return _value = other._value
    End Function
    
    Public Overrides Function GetHashCode() As Integer
        ' Option Compare Text also ignores width and kana type, so the hash does too.
        Return Globalization.CultureInfo.CurrentCulture.CompareInfo.GetHashCode(_value, Globalization.CompareOptions.IgnoreCase Or Globalization.CompareOptions.IgnoreWidth Or Globalization.CompareOptions.IgnoreKanaType)
    End Function
    
    Public Shared Operator =(left As Username, right As Username) As Boolean
        If left Is right Then
            Return True
        End If
        If left Is Nothing OrElse right Is Nothing Then
            Return False
        End If
        Return left._value = right._value
    End Operator
    
    Public Shared Operator <>(left As Username, right As Username) As Boolean
        Return Not left = right
    End Operator
    
    Public Shared Widening Operator CType(username As Username) As String
        ' Converting Nothing yields an empty string instead of throwing.
        Return If(username IsNot Nothing, username._value, String.Empty)
    End Operator
End Class
