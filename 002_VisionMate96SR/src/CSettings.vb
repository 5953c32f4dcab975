Option Strict On

Imports System.Globalization
Imports System.IO

''' <summary>
''' Keeps settings in one XML file per settings object, sConfigFolder\&lt;folder&gt;.xml, as
''' &lt;section&gt;&lt;key&gt;value&lt;/key&gt;&lt;/section&gt; elements.
''' </summary>
Public Class CSettings

    Private blCreateFolder As Boolean

    Public Sub New(ByVal blCreateFolder As Boolean)
        Me.blCreateFolder = blCreateFolder
    End Sub

    Private Function LoadFile(ByVal sFolder As String) As XmlDocument
        Dim xDoc As New XmlDocument
        xDoc.XmlResolver = Nothing
        If File.Exists(FileName(sFolder)) Then
            xDoc.Load(FileName(sFolder))
        Else
            xDoc.LoadXml("<Settings/>")
        End If
        Return xDoc
    End Function

    Private Function FileName(ByVal sFolder As String) As String
        Return sConfigFolder & "\" & sFolder & ".xml"
    End Function

    Public Sub SaveSetting(ByVal sFolder As String, ByVal sSection As String, ByVal sKey As String, ByVal oValue As Object)
        If blCreateFolder Then Directory.CreateDirectory(sConfigFolder)
        Dim xDoc As XmlDocument = LoadFile(sFolder)
        Dim xSection As XmlElement = CType(xDoc.DocumentElement.SelectSingleNode(sSection), XmlElement)
        If xSection Is Nothing Then xSection = CType(xDoc.DocumentElement.AppendChild(xDoc.CreateElement(sSection)), XmlElement)
        Dim xKey As XmlElement = CType(xSection.SelectSingleNode(sKey), XmlElement)
        If xKey Is Nothing Then xKey = CType(xSection.AppendChild(xDoc.CreateElement(sKey)), XmlElement)
        xKey.InnerText = Convert.ToString(oValue, CultureInfo.InvariantCulture)
        xDoc.Save(FileName(sFolder))
    End Sub

    ''' <summary>
    ''' Returns the stored value as the type of oDefault, or oDefault when there is none.
    ''' </summary>
    Public Function GetSetting(Of T)(ByVal sFolder As String, ByVal sSection As String, ByVal sKey As String, ByVal oDefault As T) As T
        Dim xKey As XmlNode = LoadFile(sFolder).DocumentElement.SelectSingleNode(sSection & "/" & sKey)
        If xKey Is Nothing Then Return oDefault
        Return CType(Convert.ChangeType(xKey.InnerText, GetType(T), CultureInfo.InvariantCulture), T)
    End Function

End Class
