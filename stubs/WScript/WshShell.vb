' Stand-in for the Windows Script Host shell object (COM ProgId WScript.Shell), done with Microsoft.Win32.Registry
' (under Mono a file-backed registry).
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Namespace IWshRuntimeLibrary

    <ProgId("WScript.Shell")>
    Public Class WshShell
        ''' <summary>"ROOT\key\value", or "ROOT\key\" for the key's default value.</summary>
        Public Function RegRead(Name As String) As Object
            Dim cut = Name.IndexOf("\"c)
            Dim root As RegistryKey
            Select Case If(cut < 0, Name, Name.Substring(0, cut)).ToUpperInvariant()
                Case "HKCU", "HKEY_CURRENT_USER"
                    root = Registry.CurrentUser
                Case "HKLM", "HKEY_LOCAL_MACHINE"
                    root = Registry.LocalMachine
                Case "HKCR", "HKEY_CLASSES_ROOT"
                    root = Registry.ClassesRoot
                ' HKU and HKCC are accepted here. The real RegRead knows HKEY_USERS and
                ' HKEY_CURRENT_CONFIG only by their full names and fails on these short forms.
                Case "HKU", "HKEY_USERS"
                    root = Registry.Users
                Case "HKCC", "HKEY_CURRENT_CONFIG"
                    root = Registry.CurrentConfig
                Case Else
                    Throw New Exception("Invalid root in registry key """ & Name & """.")
            End Select
            Dim rest = If(cut < 0, "", Name.Substring(cut + 1))
            Dim last = rest.LastIndexOf("\"c)
            Dim keyPath = If(last < 0, "", rest.Substring(0, last))
            Dim valueName = rest.Substring(last + 1)
            Dim value As Object = Nothing
            Using key = If(keyPath = "", root, root.OpenSubKey(keyPath))
                If key IsNot Nothing Then value = key.GetValue(valueName)
            End Using
            If value Is Nothing Then Throw New Exception("Unable to open registry key """ & Name & """ for reading.")
            Return value
        End Function
    End Class
End Namespace
