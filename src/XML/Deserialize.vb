Imports System
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization.Formatters.Soap

Namespace XML

    ''' <summary>
    ''' Осуществляет десериализацию
    ''' </summary>
    Public Class Deserialize

#Region " Xml "

        ''' <summary>
        ''' Десериализует XML файл к объекту
        ''' </summary>
        ''' <param name="path">Путь</param>
        ''' <param name="type">Тип объекта</param>
        ''' <param name="defaultNamespace">Пространство имён</param>
        ''' <returns>Объект</returns>
        ''' <remarks>XmlSerializer</remarks> 
        Public Shared Function XmlFile(ByVal path As String, ByVal type As Type, ByVal defaultNamespace As String) As Object
            Dim reader As StreamReader = Nothing
            Try
                Dim serializer As New XmlSerializer(type, defaultNamespace)
                reader = New StreamReader(path)
                Return serializer.Deserialize(reader)
            Catch ex As Exception
                Do Until ex Is Nothing
                    Debug.WriteLine(ex.Message)
                    ex = ex.InnerException
                Loop
                Throw
            Finally
                If reader IsNot Nothing Then
                    reader.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Десериализует XML файл к объекту
        ''' </summary>
        ''' <param name="path">Путь</param>
        ''' <param name="type">Тип объекта</param>
        ''' <returns>Объект</returns>
        ''' <remarks>XmlSerializer</remarks> 
        Public Shared Function XmlFile(ByVal path As String, ByVal type As Type) As Object
            Return XmlFile(path, type, Nothing)
        End Function

        ''' <summary>
        ''' Десериализует XML строку к объекту
        ''' </summary>
        ''' <param name="xml">Строковое представление XML документа</param>
        ''' <param name="type">Тип объекта</param>
        ''' <param name="defaultNamespace">Пространство имён</param>
        ''' <returns>Объект</returns>
        ''' <remarks>XmlSerializer</remarks> 
        Public Shared Function XmlString(ByVal xml As String, ByVal type As Type, ByVal defaultNamespace As String) As Object
            Dim reader As StringReader = Nothing
            Try
                Dim serializer As New XmlSerializer(type, defaultNamespace)
                reader = New StringReader(xml)
                Return serializer.Deserialize(reader)
            Catch ex As Exception
                Do Until ex Is Nothing
                    Debug.WriteLine(ex.Message)
                    ex = ex.InnerException
                Loop
                Throw
            Finally
                If reader IsNot Nothing Then
                    reader.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Десериализует XML строку к объекту
        ''' </summary>
        ''' <param name="xml">Строковое представление XML документа</param>
        ''' <param name="type">Тип объекта</param>
        ''' <returns>Объект</returns>
        ''' <remarks>XmlSerializer</remarks> 
        Public Shared Function XmlString(ByVal xml As String, ByVal type As Type) As Object
            Return XmlString(xml, type, Nothing)
        End Function

#End Region

#Region " Custom "

        ''' <summary>
        ''' Десериализует поток с помощью указанного форматера
        ''' </summary>
        ''' <param name="path">Путь к файлу</param>
        ''' <param name="formatter">Форматер</param>
        ''' <returns>Объект</returns>
        Public Shared Function CustomFile(ByVal path As String, ByVal formatter As IFormatter) As Object
            Dim stream As FileStream = Nothing
            Try
                stream = System.IO.File.OpenRead(path)
                Return formatter.Deserialize(stream)
            Finally
                If stream IsNot Nothing Then
                    stream.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Десериализует массив байтов с помощью указанного форматера
        ''' </summary>
        ''' <param name="buffer">Буфер обмена, содержащий поток для десериализации</param>
        ''' <param name="formatter">Указатели форматирования</param>
        ''' <returns>Объект</returns>
        Public Shared Function CustomArray(ByVal buffer() As Byte, ByVal formatter As IFormatter) As Object
            Dim stream As MemoryStream = Nothing
            Try
                stream = New MemoryStream(buffer)
                Return formatter.Deserialize(stream)
            Finally
                If stream IsNot Nothing Then
                    stream.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Десериализует строку с помощью указанного форматера
        ''' </summary>
        ''' <param name="text">Строка</param>
        ''' <returns>Объект</returns>
        Public Shared Function CustomString(ByVal text As String, ByVal formatter As IFormatter) As Object
            Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(text)
            Return CustomArray(buffer, formatter)
        End Function

#End Region

#Region " Soap "

        ''' <summary>
        ''' Десериализует массив байтов
        ''' </summary>
        ''' <param name="buffer">Буфер обмена, содержащий поток для десериализации</param>
        ''' <returns>Объект</returns>
        Public Shared Function SoapArray(ByVal buffer() As Byte) As Object
            Dim formatter As New SoapFormatter
            Return CustomArray(buffer, formatter)
        End Function

        ''' <summary>
        ''' Десериализует файл
        ''' </summary>
        ''' <param name="path">Путь к файлу</param>
        ''' <returns>Объект</returns>
        Public Shared Function SoapFile(ByVal path As String) As Object
            Dim formatter As New SoapFormatter
            Return CustomFile(path, formatter)
        End Function

        ''' <summary>
        ''' Десериализует строку
        ''' </summary>
        ''' <param name="soap">Строка</param>
        ''' <returns>Объект</returns>
        Public Shared Function SoapString(ByVal soap As String) As Object
            Dim formatter As New SoapFormatter
            Return CustomString(soap, formatter)
        End Function

#End Region

#Region " Binary "

        ''' <summary>
        ''' Десериализует массив байтов
        ''' </summary>
        ''' <param name="buffer">Буфер обмена, содержащий поток для десериализации</param>
        ''' <returns>Объект</returns>
        Public Shared Function BinaryArray(ByVal buffer() As Byte) As Object
            Dim formatter As New BinaryFormatter
            Return CustomArray(buffer, formatter)
        End Function

        ''' <summary>
        ''' Десериализует файл
        ''' </summary>
        ''' <param name="path">Путь к файлу</param>
        ''' <returns>Объект</returns>
        Public Shared Function BinaryFile(ByVal path As String) As Object
            Dim formatter As New BinaryFormatter
            Return CustomFile(path, formatter)
        End Function

#End Region

    End Class

End Namespace
