Option Strict On

Imports System.Globalization
Imports System.IO

''' <summary>
''' Keeps settings in one XML file per settings object, sConfigFolder\&lt;folder&gt;.xml, as
''' &lt;Section Name=""&gt;&lt;Setting Name=""&gt;value&lt;/Setting&gt;&lt;/Section&gt; elements.
''' </summary>
Public Class CSettings

    ''' <summary>
    ''' When True, SaveSetting creates sConfigFolder before each save. When False and the folder is
    ''' missing, xDoc.Save throws.
    ''' </summary>
    Private blCreateFolder As Boolean

    Public Sub New(ByVal blCreateFolder As Boolean)
        Me.blCreateFolder = blCreateFolder
    End Sub

    ''' <summary>
    ''' Example: with sConfigFolder C:\Cfg and sFolder Scanner, the path is C:\Cfg\Scanner.xml.
    ''' </summary>
    Private Function FileName(ByVal sFolder As String) As String
        Return sConfigFolder & "\" & sFolder & ".xml"
    End Function

    ''' <summary>
    ''' The file is read again on every call, so each save or read works on what is on disk. A
    ''' missing file yields an empty Settings root, so reads return their defaults and the first
    ''' save creates the file.
    ''' </summary>
    Private Function LoadFile(ByVal sFolder As String) As XmlDocument
        Dim xDoc As New XmlDocument
        ' With no resolver, loading does not fetch external DTDs or entities.
        xDoc.XmlResolver = Nothing
        If File.Exists(FileName(sFolder)) Then
            xDoc.Load(FileName(sFolder))
        Else
            xDoc.LoadXml("<Settings/>")
        End If
        Return xDoc
    End Function

    ''' <summary>
    ''' The child element of xParent with the name, created when missing and blCreate.
    ''' </summary>
    Private Shared Function Child(ByVal xParent As XmlNode, ByVal sElement As String, ByVal sName As String, ByVal blCreate As Boolean) As XmlElement
        ' A match needs both the element name and the Name attribute. The first match wins, so a
        ' later duplicate entry is never read or written.
        For Each xNode As XmlNode In xParent.ChildNodes
            Dim xElement As XmlElement = TryCast(xNode, XmlElement)
            If xElement IsNot Nothing AndAlso xElement.Name = sElement AndAlso xElement.GetAttribute("Name") = sName Then Return xElement
        Next
        If Not blCreate Then Return Nothing
        ' A new section or key is appended after its existing siblings.
        Dim xNew As XmlElement = xParent.OwnerDocument.CreateElement(sElement)
        xNew.SetAttribute("Name", sName)
        Return CType(xParent.AppendChild(xNew), XmlElement)
    End Function

    Public Sub SaveSetting(ByVal sFolder As String, ByVal sSection As String, ByVal sKey As String, ByVal oValue As Object)
        If blCreateFolder Then Directory.CreateDirectory(sConfigFolder)
        Dim xDoc As XmlDocument = LoadFile(sFolder)
        ' Missing sections and keys are created, and an existing value is overwritten. A Nothing
        ' value is stored as empty text. The invariant culture stores 1.5 as 1.5 in any locale,
        ' and GetSetting reads it back the same way.
        Child(Child(xDoc.DocumentElement, "Section", sSection, True), "Setting", sKey, True).InnerText = Convert.ToString(oValue, CultureInfo.InvariantCulture)
        xDoc.Save(FileName(sFolder))
    End Sub

    ''' <summary>
    ''' Returns the stored value as the type of oDefault, or oDefault when there is none.
    ''' </summary>
    Public Function GetSetting(Of T)(ByVal sFolder As String, ByVal sSection As String, ByVal sKey As String, ByVal oDefault As T) As T
        Dim xSection As XmlElement = Child(LoadFile(sFolder).DocumentElement, "Section", sSection, False)
        Dim xKey As XmlElement = If(xSection Is Nothing, Nothing, Child(xSection, "Setting", sKey, False))
        If xKey Is Nothing Then Return oDefault
        ' Text that does not convert to T throws instead of returning oDefault. For example, abc
        ' read as an Integer throws.
        Return CType(Convert.ChangeType(xKey.InnerText, GetType(T), CultureInfo.InvariantCulture), T)
    End Function

End Class
