' Reads four display settings from an XML file in the user's folder and returns them through the
' ByRef parameters. Each node is read in its own Try, so a missing node blanks only its own value,
' and a missing file gives the same defaults for all four. If loading fails, the outer Catch
' leaves every argument as the caller passed it.
Imports System.IO
Imports ExcelTestVB.clsConstants

Partial Public Class Frm_ExcelUtility
    Inherits Form

    '*****************************************************************************************
    '*PROCEDURE TO GET EXCEL TABLE FORMATTING AND SPREAD IMAGE SETTINGS FROM SETTINGS XML FILE
    '*****************************************************************************************
    Private Sub ReadConfigFile(ByVal stUserDetailFolder As String, ByRef stToolTipText As String, ByRef iStartRowNumber As Integer, ByRef stHYPERLINKTOOLTIP As String, ByRef stHYPERLINKTOOLTIPIMAGES As String)
        ' The path is built by plain concatenation, so the folder must already end with a path
        ' separator.
        Dim stTBLSET_XMLFileName As String = stUserDetailFolder & fd_Create_Remittance_Advice
        Try
            If (File.Exists(stTBLSET_XMLFileName)) Then

                Dim xmlTBLDoc As New Xml.XmlDocument
                ' Malformed XML throws here and falls to the outer Catch, which skips every
                ' assignment below.
                xmlTBLDoc.Load(stTBLSET_XMLFileName)
                Try
                    ' InnerXml keeps markup escaped, so "&amp;" stays as written. A missing node
                    ' throws here and yields a blank.
                    stToolTipText = xmlTBLDoc.SelectSingleNode("XMLTAGS/tooltiptextvar").InnerXml
                Catch ex As Exception
                    stToolTipText = ""
                End Try
                Try
                    ' Val reads only the leading number, so "12abc" gives 12 and "abc" gives 0. A
                    ' value too large for Integer makes CInt throw, which also yields 0.
                    iStartRowNumber = CInt(Val(xmlTBLDoc.SelectSingleNode("XMLTAGS/tableRowStartvar").InnerXml))
                Catch ex As Exception
                    iStartRowNumber = 0
                End Try
                Try
                    stHYPERLINKTOOLTIP = xmlTBLDoc.SelectSingleNode("XMLTAGS/hyperLinkToolTipvar").InnerXml
                Catch ex As Exception
                    stHYPERLINKTOOLTIP = ""
                End Try
                Try
                    stHYPERLINKTOOLTIPIMAGES = xmlTBLDoc.SelectSingleNode("XMLTAGS/hyperLinkToolTipImagesvar").InnerXml
                Catch ex As Exception
                    stHYPERLINKTOOLTIPIMAGES = ""
                End Try
            Else
                ' These are the same defaults as the per-node fallbacks, so a missing file and an
                ' empty file look alike to callers.
                stToolTipText = ""
                iStartRowNumber = 0
                stHYPERLINKTOOLTIP = ""
                stHYPERLINKTOOLTIPIMAGES = ""
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
