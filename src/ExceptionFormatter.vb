' Serializes an exception and its inner exceptions into an XML fragment without a declaration.
' ToXmlString owns the writers and starts WriteException with a depth of 10. WriteException writes
' the message, the stack trace as CDATA, the source, the target site and each Data entry. It then
' nests the inner exception's element inside an InnerException element while depth remains.
Imports System.IO
Imports System.Xml

Public Module ExceptionFormatter

    Public Function ToXmlString(ByVal ex As Exception) As String
        Using sw As New StringWriter()
            Using xw As XmlWriter = XmlWriter.Create(sw, New XmlWriterSettings() With {.OmitXmlDeclaration = True})
                ' With levels 10, the recursion goes 10, 9 … 0, so at most 11 exceptions are
                ' written. A negative start value would never reach zero and would follow the
                ' whole chain.
                WriteException(ex, xw, 10)
                ' The writer must be flushed before reading the StringWriter, or buffered output
                ' would be missing.
                xw.Flush()
                Return sw.ToString()
            End Using
        End Using
    End Function

    Public Sub WriteException(ByVal ex As Exception, ByVal writer As XmlWriter, ByVal levels As Integer)
        writer.WriteStartElement("Exception")
        writer.WriteElementString("Message", ex.Message)
        writer.WriteStartElement("StackTrace")
        writer.WriteCData(ex.StackTrace)
        writer.WriteEndElement()
        writer.WriteElementString("Source", ex.Source)
        writer.WriteElementString("TargetSite", If(ex.TargetSite IsNot Nothing, ex.TargetSite.ToString(), Nothing))
        writer.WriteStartElement("Data")
        For Each key In ex.Data.Keys
            writer.WriteStartElement("Item")
            writer.WriteElementString("Name", key.ToString())
            Try
                ' A Nothing value throws NullReferenceException here, so it is recorded as
                ' ToStringMethodFailed, like a throwing ToString.
                Dim val As String = ex.Data(key).ToString()
                writer.WriteElementString("Value", val)
            Catch ex2 As Exception
                writer.WriteElementString("ToStringMethodFailed", String.Empty)
            End Try
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
        If levels <> 0 And ex.InnerException IsNot Nothing Then
            writer.WriteStartElement("InnerException")
            WriteException(ex.InnerException, writer, levels - 1)
            writer.WriteEndElement()
        End If
        writer.WriteEndElement()
    End Sub

End Module
