Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Ce module contient les déclarations des APIs Windows
''' Il gère également :
'''           - la transformation d'un chemin long en chemin court
''' </summary>
''' <remarks>Déclarations + Utilisation des APIs Windows</remarks>
Friend Module M_API

#Region "Déclaration de l'API GetModuleFileName"
    ''' <summary>
    ''' The caller passes a StringBuilder already sized to nSize characters. The return value is the
    ''' number of characters copied, and zero means failure.
    ''' </summary>
    Public Declare Function GetModuleFileName Lib "Kernel32.dll" Alias "GetModuleFileName" (ByVal hModule As IntPtr, ByVal lpFilename As Text.StringBuilder, ByVal nSize As Integer) As Integer
#End Region

#Region "Déclaration de l'API GetShortPathName"
    Public Class Interop
        <System.Runtime.InteropServices.DllImportAttribute("kernel32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
        Public Shared Function GetShortPathName(ByVal longPath As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal ShortPath As System.Text.StringBuilder, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U4)> ByVal bufferSize As Integer) As Integer
        End Function
    End Class
#End Region

    ''' <summary>
    ''' Returns the 8.3 short form of an existing path. If the API call returns zero, the input path
    ''' comes back unchanged, so callers always get a usable path string.
    ''' </summary>
    Public Function F_CheminCourt(ByVal Path As String) As String
        '---------------------------------------------------------------------
        ' Procédure     : F_CheminCourt
        ' Objet         : Transforme le chemin d'un fichier long en chemin dos 8.3
        '---------------------------------------------------------------------
        Dim CheminCourt As New System.Text.StringBuilder(1024)
        Try
            ' The size passed is the buffer's capacity, 1024 characters. Zero is returned
            ' when the path cannot be resolved, for example when it does not exist.
            Dim Result As Integer = Interop.GetShortPathName(Path, CheminCourt, CheminCourt.Capacity)
            If Not Result = 0 Then
                Return CheminCourt.ToString
            Else
                Return Path
            End If
        Catch ex As Exception
            ' On an exception, the error handler's return value takes the place of the path.
            Return M04_GestionErreurs.F_InterceptionErreurs(ex, "", "")
        End Try
    End Function

End Module
