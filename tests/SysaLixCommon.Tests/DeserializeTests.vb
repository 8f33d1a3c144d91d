Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Text
Imports SysaLix.Common.XML

''' <summary>
''' The public fields serve XmlSerializer, and &lt;Serializable&gt; is needed by the SOAP and binary
''' formatters.
''' </summary>
<Serializable>
Public Class DeserializeSample
    Public Name As String
    Public Count As Integer
End Class

Public Class DeserializeTests
    Inherits TempFolderTest

    ''' <summary>
    ''' The Cyrillic name checks that each format keeps non-ASCII text.
    ''' </summary>
    Private ReadOnly sample As New DeserializeSample With {.Name = "Ёж", .Count = 3}

    ''' <summary>
    ''' Serializes the same sample with any IFormatter, so each reader is fed the output of its
    ''' matching writer.
    ''' </summary>
    Private Function Serialized(formatter As IFormatter) As Byte()
        Using stream As New MemoryStream()
            formatter.Serialize(stream, sample)
            Return stream.ToArray()
        End Using
    End Function

    Private Sub AssertSample(result As Object)
        Dim read As DeserializeSample = Assert.IsType(Of DeserializeSample)(result)
        ' Comparing both fields as one string array gives a single assertion that shows both
        ' values on failure.
        Assert.Equal({"Ёж", "3"}, {read.Name, read.Count.ToString()})
    End Sub

    <Fact>
    Public Sub XmlTextAndFilesGiveTheObject()
        ' The namespace argument must match the document's xmlns for the root element to be
        ' recognised.
        AssertSample(Deserialize.XmlString("<DeserializeSample xmlns=""urn:t""><Name>Ёж</Name><Count>3</Count></DeserializeSample>", GetType(DeserializeSample), "urn:t"))
        Dim file As String = Path.Combine(dir, "s.xml")
        ' This document has no namespace, so XmlFile is called without one.
        System.IO.File.WriteAllText(file, "<?xml version=""1.0"" encoding=""utf-8""?><DeserializeSample><Name>Ёж</Name><Count>3</Count></DeserializeSample>")
        AssertSample(Deserialize.XmlFile(file, GetType(DeserializeSample)))
        ' Unclosed XML surfaces as InvalidOperationException, the type XmlSerializer wraps read
        ' errors in.
        Assert.Throws(Of InvalidOperationException)(Function() Deserialize.XmlString("<DeserializeSample>", GetType(DeserializeSample)))
        Assert.Throws(Of FileNotFoundException)(Function() Deserialize.XmlFile(Path.Combine(dir, "none.xml"), GetType(DeserializeSample)))
    End Sub

    <Fact>
    Public Sub SoapBinaryAndACustomFormatterReadArraysFilesAndText()
        Dim soap As Byte() = Serialized(New SoapFormatter())
        AssertSample(Deserialize.SoapArray(soap))
        ' SOAP output is XML text, so it survives being turned into a UTF-8 string for SoapString.
        AssertSample(Deserialize.SoapString(Encoding.UTF8.GetString(soap)))
        Dim file As String = Path.Combine(dir, "s.soap")
        System.IO.File.WriteAllBytes(file, soap)
        AssertSample(Deserialize.SoapFile(file))
        Dim binary As Byte() = Serialized(New BinaryFormatter())
        AssertSample(Deserialize.BinaryArray(binary))
        ' The same path is reused, and each write replaces the file.
        System.IO.File.WriteAllBytes(file, binary)
        AssertSample(Deserialize.BinaryFile(file))
        ' NetDataContractSerializer implements IFormatter, so it fits both the Serialized helper
        ' and CustomFile.
        System.IO.File.WriteAllBytes(file, Serialized(New NetDataContractSerializer()))
        AssertSample(Deserialize.CustomFile(file, New NetDataContractSerializer()))
        ' SOAP bytes given to the binary reader fail with SerializationException rather than
        ' giving Nothing.
        Assert.Throws(Of SerializationException)(Function() Deserialize.BinaryArray(soap))
    End Sub
End Class
