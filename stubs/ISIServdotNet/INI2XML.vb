' Stand-in for the maker's ISIServdotNet library, which can't be had here: only INI2XML.Convert,
' the one member VDM10NET calls. It turns a quasi-INI file ([Section] lines, then key=value lines)
' into the settings XML that modMain.GetXMLItem and SetXMLitem read: Section rows with a Name,
' holding Setting rows with a Name and a Value, so that DataSet.ReadXml makes the Section_Id relation.
Imports System.IO
Imports System.Xml

Namespace ISIServdotNet
    Public Class INI2XML
        ''' <summary>
        ''' True when xmlPath was written. Lines before the first section, blank lines and
        ''' lines starting with ";" are skipped.
        ''' </summary>
        Public Shared Function Convert(ByVal iniPath As String, ByVal xmlPath As String) As Boolean
            Try
                Dim settings As New XmlWriterSettings With {.Indent = True}
                Using w As XmlWriter = XmlWriter.Create(xmlPath, settings)
                    w.WriteStartElement("ISIVideo")
                    Dim inSection As Boolean = False
                    For Each rawLine As String In File.ReadAllLines(iniPath)
                        Dim line As String = rawLine.Trim()
                        If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                            If inSection Then w.WriteEndElement()
                            w.WriteStartElement("Section")
                            w.WriteAttributeString("Name", line.Substring(1, line.Length - 2).Trim())
                            inSection = True
                        ElseIf inSection AndAlso line.Contains("=") AndAlso Not line.StartsWith(";") Then
                            Dim eq As Integer = line.IndexOf("="c)
                            w.WriteStartElement("Setting")
                            w.WriteAttributeString("Name", line.Substring(0, eq).Trim())
                            w.WriteAttributeString("Value", line.Substring(eq + 1).Trim())
                            w.WriteEndElement()
                        End If
                    Next
                    If inSection Then w.WriteEndElement()
                    w.WriteEndElement()
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class
End Namespace
