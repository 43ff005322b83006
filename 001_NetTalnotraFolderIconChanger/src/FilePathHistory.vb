' Keeps a per-key list of recently used file paths with timestamps and persists it as an XML file
' under the user's application-data folder. Callers create a FilePathHistory with a key name. Load
' then replaces the in-memory list from the XML file when one exists, Add records each use, and
' Save writes the newest entries back. The product name and key name form part of the file path
' and also serve as the XML root and child element names, so Load only reads files written with
' matching settings.
Option Compare Text

Imports System.IO

''' <summary>
''' Module-level helpers that give the numeric value of a ShellIconKeyType, either as an Integer or
''' as its decimal text.
''' </summary>
Friend Module Extensions
    Public Function ToValue(ByVal this As AdvancedFunctionsLib.ShellIconKeyType) As Integer
        Return CInt(this)
    End Function
    Public Function ToValueText(ByVal this As AdvancedFunctionsLib.ShellIconKeyType) As String
        Return CInt(this).ToString
    End Function
End Module

Public Class FilePathHistory
    Implements IDisposable

    Private nameValue As String
    Public ReadOnly Property Name() As String
        Get
            Return Me.nameValue
        End Get
    End Property
    ''' <summary>
    ''' Maximum number of entries returned by Items and therefore written by Save; the internal list
    ''' may hold up to ten more before Add trims it.
    ''' </summary>
    Private limitCountValue As Integer
    Private ReadOnly Property LimitCount() As Integer
        Get
            Return Me.limitCountValue
        End Get
    End Property
    Private xmlfileUserApplicationDataValue As String
    Public Property XmlfileUserApplicationData() As String
        Get
            Return Me.xmlfileUserApplicationDataValue
        End Get
        Set(ByVal value As String)
            ' An empty or null value falls back to the current user's application-data folder, so
            ' the first path segment is not empty.
            If String.IsNullOrEmpty(value) Then
                value = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData
            End If
            Me.xmlfileUserApplicationDataValue = value
        End Set
    End Property
    Private xmlfileCompanyNameValue As String
    Public Property XmlfileCompanyName() As String
        Get
            Return Me.xmlfileCompanyNameValue
        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(value) Then
                value = "Talnotra.net"
            End If
            Me.xmlfileCompanyNameValue = value
        End Set
    End Property
    Private xmlfileProductNameValue As String
    Public Property XmlfileProductName() As String
        Get
            Return Me.xmlfileProductNameValue
        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(value) Then
                value = "フォルダのアイコンを変更"
            End If
            Me.xmlfileProductNameValue = value
        End Set
    End Property

    Private itemsValue As List(Of FilePathHistoryItem)
    Public ReadOnly Property Items() As IEnumerable(Of FilePathHistoryItem)
        Get
            ' Sorted newest first by LastUpdateDateTime and capped at limitCountValue; the query
            ' is lazy, so each enumeration re-sorts the current list.
            Return itemsValue.OrderByDescending(Function(item) item.LastUpdateDateTime).Take(Me.limitCountValue)
        End Get
    End Property
    Private ReadOnly Property XmlFileFullPath() As String
        Get
            ' Joins the data folder, company name and product name with backslashes, then appends
            ' the key name with an .xml extension.
            Return Me.xmlfileUserApplicationDataValue + "\" + Me.xmlfileCompanyNameValue + "\" + Me.xmlfileProductNameValue + "\" + Me.nameValue + ".xml"
        End Get
    End Property

    Public Sub New(ByVal historyKeyName As String, Optional ByVal itemLimitCount As Integer = 9)
        Me.nameValue = historyKeyName
        Me.limitCountValue = itemLimitCount
        itemsValue = New List(Of FilePathHistoryItem)(Me.limitCountValue)
        ' CurrentUserApplicationData already ends in company, product and version folders;
        ' stripping three levels leaves the base per-user data folder, and XmlFileFullPath then
        ' appends company and product again.
        Me.XmlfileUserApplicationData = IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData)))
        Me.XmlfileCompanyName = My.Application.Info.CompanyName
        Me.XmlfileProductName = My.Application.Info.ProductName
    End Sub

    Public Sub Load()
        Dim ns As XNamespace = XNamespace.Get("")
        Dim itemName As XName = ns.GetName("item")
        Dim pathAttributeName As XName = ns.GetName("path")
        Dim dateAttributeName As XName = ns.GetName("date")
        ' When no file exists, the current in-memory list is kept unchanged.
        If File.Exists(XmlFileFullPath) Then
            Dim cachedList As New List(Of FilePathHistoryItem)(Me.limitCountValue)

            Dim xDocument As XDocument = XDocument.Load(XmlFileFullPath)
            ' Expects the layout that Save writes: a root element named after the product, one
            ' child named after the history key, and item elements carrying path and date
            ' attributes.
            For Each xelement In xDocument.Element(Me.xmlfileProductNameValue).Element(Me.nameValue).Elements(itemName)
                ' Dates are parsed with the current culture, which matches the culture-sensitive
                ' format string used in Save.
                cachedList.Add(New FilePathHistoryItem() With { _
                          .FileFullPath = CStr(xelement.Attribute(pathAttributeName)), _
                          .LastUpdateDateTime = DateTime.Parse(CStr(xelement.Attribute(dateAttributeName))) _
                        })
            Next

            ' The list is swapped only after every item has parsed, so a parse exception leaves
            ' the previous entries in place.
            itemsValue = cachedList
        End If
    End Sub
    Public Sub Save()
        Dim ns As XNamespace = XNamespace.Get("")
        Dim itemName As XName = ns.GetName("item")
        Dim pathAttributeName As XName = ns.GetName("path")
        Dim dateAttributeName As XName = ns.GetName("date")

        ' Only the entries exposed by Items are written, so at most limitCountValue of the newest
        ' paths survive a save.
        Dim xmlDoc As New XDocument( _
           New XDeclaration("1.0", "utf-8", "yes"), _
           New XElement(Me.xmlfileProductNameValue, _
                New XElement(Me.nameValue, (From oneItem In Me.Items _
                                        Select New XElement(itemName, _
                                                  New XAttribute(pathAttributeName, oneItem.FileFullPath), _
                                                  New XAttribute(dateAttributeName, oneItem.LastUpdateDateTime.ToString("yyyy/MM/dd HH:mm:ss"))))) _
                )
           )
        ' Creates the company and product folders if they are missing before the document is
        ' written into them.
        Directory.CreateDirectory(Path.GetDirectoryName(XmlFileFullPath))
        xmlDoc.Save(XmlFileFullPath)
    End Sub

    Public Sub Add(ByVal fileFullPath As String, ByVal updateDateTime As DateTime)
        ' Paths are matched ignoring case, so the same path in different casing updates one entry
        ' instead of adding a duplicate.
        Dim item As FilePathHistoryItem = itemsValue. _
            Where(Function(oneItem) LCase(oneItem.FileFullPath) = LCase(fileFullPath)). _
            FirstOrDefault
        If item Is Nothing Then
            itemsValue.Add(New FilePathHistoryItem() With { _
                               .FileFullPath = fileFullPath, _
                               .LastUpdateDateTime = updateDateTime _
                            })
        Else
            ' Reassigning the path keeps the casing from the latest call.
            item.FileFullPath = fileFullPath
            item.LastUpdateDateTime = updateDateTime
        End If

        ' Trimming waits until the list exceeds the limit by ten: with the default limit of 9, the
        ' twentieth distinct path cuts the list back to the 9 newest.
        If itemsValue.Count > Me.limitCountValue + 10 Then
            itemsValue = Me.Items.ToList
        End If
    End Sub


#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' 重複する呼び出しを検出するには

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                itemsValue = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' このコードは Visual Basic による正しい実装を追加するために追加されました。
    Public Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。上の Dispose(ByVal disposing As Boolean) にクリーンアップ コードを入力します。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

''' <summary>
''' Plain data holder for one history entry; Add mutates existing instances in place.
''' </summary>
Public Class FilePathHistoryItem
    Public FileFullPath As String
    Public LastUpdateDateTime As Date
End Class
