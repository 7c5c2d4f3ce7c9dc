' Stand-ins for the vendor's registration and licence libraries (RegistrationCommn, Express and ExtExpress
' BasicAuth, Controllar). There is no licence server here: every one of them refuses, giving no activation.
Namespace RegistrationCommn
    Public Class RegistrationClass
        Public Sub New(id As String, regNo As String)
        End Sub
        ''' <summary>The activation server can't be reached: the caller's "not active" values stay as they are.</summary>
        Public Sub GetSWActiveDetails(ByRef activeYear As Double, ByRef users As Integer)
        End Sub
    End Class
End Namespace

Namespace Express
    Public Class BasicAuth
        Public Sub New(keys As String())
        End Sub
        ''' <summary>No registration: no hash.</summary>
        Public Function getHashType() As String
            Return ""
        End Function
    End Class
End Namespace

Namespace ExtExpress
    Public Class BasicAuth
        Inherits Express.BasicAuth
        Public Sub New(keys As String())
            MyBase.New(keys)
        End Sub
    End Class
End Namespace

Namespace Controllar
    Public Class Ctrl_Login
        ''' <summary>No registration information: year and user count are zero.</summary>
        Public Sub ReadRegistrationInfo(ByRef year As Double, ByRef users As Integer, tdsType As String, regNo As String)
            year = 0
            users = 0
        End Sub
    End Class
End Namespace
