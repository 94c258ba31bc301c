' Keeps project data in XML files. The single-argument Write and Read store one object per section
' under /ConstructProject in ITEMXML.xml, found through Application.StartupPath, using
' XmlSerializer and a type attribute. WriteMain rebuilds the whole project tree from a DataSet.
' The other Write overloads replace or add one section below a parent path, built from a
' DataTable, a DataRow or attribute arrays. Each writer loads the existing file with LoadXmlFile,
' changes the DOM in memory, and then overwrites the file with FileMode.Create, so a failure
' before the save leaves the file on disk as it was.
Imports System.Xml
Imports System.IO
Imports System.Globalization
Imports System.Xml.Serialization
Imports System.Web.HttpUtility
Imports System.Data
Imports System.Windows.Forms
Imports System.Threading
Imports WaterCost.Module
Imports WaterCost.Win
Imports WaterCost.FSD
Imports C1.Win.C1FlexGrid
Namespace WaterCost.Win
Public NotInheritable Class ConfigManager
    Private Sub New()
    End Sub

    Private m_singleton As ConfigManager = Nothing
    Private Const m_defaultFileName As String = "ITEMXML.xml"

    Public Shared Sub Write(ByVal sectionName As String, ByVal configValue As Object)
        ' Stores the value without the encryptedData wrapper.
        Write(sectionName, configValue, False)
    End Sub
    ''' <summary>
    ''' Stores what Read gives back: /ConstructProject/section/value with the type attribute, inside
    ''' encryptedData when needEncrypt (kept as plain XML, as Read takes it). As in Read, any failure
    ''' (for example a section name that is no XML name) leaves the file as it was.
    ''' </summary>
    Public Shared Sub Write(ByVal sectionName As String, ByVal configValue As Object, ByVal needEncrypt As Boolean)
        ' This is the same path that Read(sectionName) uses, so the two overloads pair up.
        Dim path As String = Application.StartupPath() & "\" & m_defaultFileName
        Dim doc As New XmlDocument()
        Try
            ' When the file does not parse, the write starts over from an empty document, so after
            ' the save the file holds only this section.
            If File.Exists(path) Then
                Try
                    LoadXmlFile(doc, path)
                Catch ex As XmlException
                    doc = New XmlDocument()
                End Try
            End If
            ' If the file's root element has another name, appending a second root throws, and the
            ' outer catch leaves the file untouched.
            Dim root As XmlNode = doc.SelectSingleNode("/ConstructProject")
            If root Is Nothing Then root = doc.AppendChild(doc.CreateElement("ConstructProject"))
            ' The section name is used as an XPath relative to the root. RemoveAll drops the old
            ' value, including any encryptedData wrapper, before the new one goes in.
            Dim section As XmlNode = root.SelectSingleNode(sectionName)
            If section Is Nothing Then
                section = root.AppendChild(doc.CreateElement(sectionName))
            Else
                section.RemoveAll()
            End If
            Dim value As XmlElement = doc.CreateElement("value")
            ' The assembly-qualified name lets Create find the type again with Type.GetType. A
            ' Nothing configValue throws here and nothing is written.
            value.SetAttribute("type", configValue.GetType().AssemblyQualifiedName)
            ' Serialize returns a node owned by its own XmlDocument, so it must be imported before
            ' it can be appended here.
            value.AppendChild(doc.ImportNode(Serialize(configValue), True))
            ' Reassigning section nests the value as section/encryptedData/value. Read accepts
            ' both this shape and section/value.
            If needEncrypt Then section = section.AppendChild(doc.CreateElement("encryptedData"))
            section.AppendChild(value)

            Dim writeStream As FileStream = Nothing
            Try
                writeStream = New FileStream(path, FileMode.Create)
                doc.Save(writeStream)
            Finally
                If writeStream IsNot Nothing Then
                    writeStream.Dispose()
                End If
            End Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Needs the tables ConstructProject, TenderInfo, SingleProject, UnitProject, SumaryItem,
    ''' BQItem, NormItem, NormResUsageItem, BQPriceAnalysisItem, ResourceItem and ResourceUsage.
    ''' Only row 0 of the first three is used. A missing table or row throws, and the catch at the
    ''' end reports it, so the file is not saved.
    ''' </summary>
    Public Overloads Shared Sub WriteMain(ByVal fileName As String, ByVal ds As DataSet)

        Try
            Dim doc As New XmlDocument


            Dim currRoot As XmlNode
            Dim secName As String
            '-------------------------------------

            Dim path As String = fileName
            ' A parse failure is ignored, and the build goes on with whatever doc holds.
            If File.Exists(path) Then
                Try
                    '讀取文件
                    LoadXmlFile(doc, path)
                Catch ex As XmlException
                End Try
            End If

            ' The file is loaded but never saved in this case, so it stays unchanged.
            If ds Is Nothing Then
                Exit Sub
            End If


            Dim dt As DataTable
            dt = ds.Tables("ConstructProject")

            Dim newPNode As XmlElement
            Dim intLoop As Integer
            ' This selects the root element when it is named ConstructProject.
            newPNode = doc.SelectSingleNode("ConstructProject")
            If newPNode Is Nothing Then
                currRoot = doc.CreateNode(XmlNodeType.Element, "", "ConstructProject", "")
                ' The new root carries row 0 of the ConstructProject table as attributes, one per
                ' column.
                currRoot = doc.ImportNode(Serialize01("ConstructProject", dt.Rows(0)), True)
                doc.AppendChild(currRoot)
                newPNode = currRoot
            Else
                '如果存在，那麽這個節點會被刪除
                newPNode.RemoveAll()

                ' RemoveAll also dropped every earlier child, such as TenderInfo and
                ' SingleProject, so the full tree below is rebuilt on every call. Appending ""
                ' turns DBNull into an empty attribute value.
                For intLoop = 0 To dt.Columns.Count - 1
                    newPNode.SetAttribute(dt.Columns(intLoop).ColumnName, dt.Rows(0).Item(intLoop) & "")
                Next
            End If

            'Insert into MainData
            Dim node As XmlNode
            secName = "TenderInfo"
            Dim newElement As XmlElement = doc.CreateElement(secName)
            Dim dtmain As DataTable = ds.Tables(secName)
            Dim subnode As XmlElement
            ' TenderInfo and SingleProject become sibling children of the root, in that order.
            subnode = Serialize01(secName, dtmain.Rows(0))
            node = doc.ImportNode(subnode, True)
            newPNode.AppendChild(node)

            '掛接單項工程
            Dim singleNode As XmlElement
            secName = "SingleProject"

            singleNode = doc.CreateElement(secName)
            Dim dtsigle As DataTable

            dtsigle = ds.Tables(secName)
            subnode = Serialize01(secName, dtsigle.Rows(0))
            ' The imported SingleProject element is kept in singleNode because every UnitProject
            ' element is appended under it.
            singleNode = doc.ImportNode(subnode, True)
            newPNode.AppendChild(singleNode)



            '掛接單位工程
            Dim intLoop01 As Integer
            Dim unitNode As XmlElement
            Dim bqnode As XmlElement
            Dim itemnode As XmlElement

            Dim SecName01 As String = "UnitProject"
            Dim SecBQ As String = "BQTable"
            Dim SecBQItem As String = "BQItem"

            Dim SecNorm As String = "Norms"
            Dim SecNormItem As String = "NormItem"
            Dim SecNormRes As String = "NormResUsageItem"

            Dim SecBQNR As String = "BQPriceAnalysisItem"



            Dim SecRes As String = "Resource"
            Dim SecResItem As String = "ResourceItem"
            Dim SecResUsage As String = "ResourceUsage"

            Dim dtunit As DataTable
            Dim dtbq As DataTable
            Dim dtitem As DataTable
            Dim dtresitem As DataTable

            Dim dtbqnr As DataTable

            Dim dtres As DataTable
            Dim dtresusage As DataTable
            dtunit = ds.Tables(SecName01)
            ' The BQTable elements are filled from the BQItem table.
            dtbq = ds.Tables(SecBQItem)

            '套價關係
            dtitem = ds.Tables(SecNormItem)
            dtresitem = ds.Tables(SecNormRes)

            '單價關係
            dtbqnr = ds.Tables(SecBQNR)

            '材料
            dtres = ds.Tables(SecResItem)
            dtresusage = ds.Tables(SecResUsage)


            Dim summarynode As XmlElement
            Dim summarysecname As String

            Dim dt1 As DataTable
            Dim intloop02 As Integer
            Dim intloop03 As Integer
            Dim subres As XmlElement
            ' Each UnitProject element gets three children in this order: Summary, BQTable and
            ' Resource.
            For intLoop = 0 To dtunit.Rows.Count - 1
                unitNode = doc.CreateElement(SecName01)
                subnode = Serialize01(SecName01, dtunit.Rows(intLoop))
                '托拽單位工程條碼
                unitNode = doc.ImportNode(subnode, True)
                singleNode.AppendChild(unitNode)

                '托拽概算
                summarysecname = "Summary"
                summarynode = doc.CreateElement(summarysecname)
                unitNode.AppendChild(summarynode)
                secName = "SumaryItem"
                dt1 = ds.Tables(secName)
                ' The ProjectID value is formatted without quotes, so ProjectID 7 gives
                ' "UnitProjectID=7". These filters stay set on each table's DefaultView after the
                ' method returns.
                dt1.DefaultView.RowFilter = String.Format("UnitProjectID={0}", dtunit.Rows(intLoop).Item("ProjectID"))
                For intloop02 = 0 To dt1.DefaultView.Count - 1
                    subnode = doc.CreateElement(secName)
                    Dim node01 As XmlNode = Serialize01(secName, dt1.DefaultView.Item(intloop02).Row)
                    subnode = doc.ImportNode(node01, True)
                    ' The parent element already expresses the link, so the key attribute is
                    ' dropped.
                    subnode.RemoveAttribute("UnitProjectID")
                    summarynode.AppendChild(subnode)
                Next

                '托拽工程量
                bqnode = doc.CreateElement(SecBQ)
                unitNode.AppendChild(bqnode)

                dtbq.DefaultView.RowFilter = String.Format("UnitProjectID={0}", dtunit.Rows(intLoop).Item("ProjectID"))
                For intLoop01 = 0 To dtbq.DefaultView.Count - 1
                    itemnode = doc.CreateElement(SecBQItem)
                    Dim node01 As XmlNode = Serialize01(SecBQItem, dtbq.DefaultView.Item(intLoop01).Row)
                    '托拽Bqitem
                    itemnode = doc.ImportNode(node01, True)
                    ' Only the XML attributes are removed. The row still holds priceid and treeid,
                    ' and the NormItem filter below reads them from the row.
                    itemnode.RemoveAttribute("UnitProjectID")

                    itemnode.RemoveAttribute("priceid")
                    itemnode.RemoveAttribute("treeid")
                    bqnode.AppendChild(itemnode)

                    '托拽套價關係

                    Dim secnodenorm As XmlElement
                    secnodenorm = doc.CreateElement(SecNorm)
                    itemnode.AppendChild(secnodenorm)

                    ' Norm items are matched on both keys of the current BQ row. For example,
                    ' priceid 3 and treeid 12 give "priceid=3 and treeid=12".
                    dtitem.DefaultView.RowFilter = String.Format("priceid={0} and treeid={1}", dtbq.DefaultView.Item(intLoop01).Row.Item("priceid"), dtbq.DefaultView.Item(intLoop01).Row.Item("treeid"))
                    Dim node02 As XmlNode
                    For intloop02 = 0 To dtitem.DefaultView.Count - 1

                        Dim itemnode01 As XmlElement = doc.CreateElement(SecNormItem)
                        node02 = Serialize01(SecNormItem, dtitem.DefaultView.Item(intloop02).Row)
                        itemnode01 = doc.ImportNode(node02, True)
                        ' XML attribute names are case-sensitive, so each name here must match its
                        ' column's case exactly. The DataRow.Item lookups find a column whatever
                        ' its case.
                        itemnode01.RemoveAttribute("UnitProjectID")
                        itemnode01.RemoveAttribute("Priceid")
                        itemnode01.RemoveAttribute("treeid")
                        itemnode01.RemoveAttribute("RationID")
                        secnodenorm.AppendChild(itemnode01)

                        ' Resource usages are linked by MainResourceID equal to the norm item's
                        ' Rationid. They are nested under that NormItem element, not under Norms.
                        dtresitem.DefaultView.RowFilter = String.Format("MainResourceID={0}", dtitem.DefaultView.Item(intloop02).Row.Item("Rationid"))

                        Dim node03 As XmlNode
                        Dim resitem As XmlElement
                        For intloop03 = 0 To dtresitem.DefaultView.Count - 1
                            resitem = doc.CreateElement(SecNormRes)
                            node03 = Serialize01(SecNormRes, dtresitem.DefaultView.Item(intloop03).Row)
                            resitem = doc.ImportNode(node03, True)
                            resitem.RemoveAttribute("UnitProjectID")
                            resitem.RemoveAttribute("MainResourceID")
                            itemnode01.AppendChild(resitem)
                        Next

                    Next

                    ' Price analysis rows use the same two keys as the norm items. They are
                    ' appended straight to the BQItem element, after its Norms child.
                    dtbqnr.DefaultView.RowFilter = String.Format("priceid={0} and treeid={1}", dtbq.DefaultView.Item(intLoop01).Row.Item("priceid"), dtbq.DefaultView.Item(intLoop01).Row.Item("treeid"))
                    For intIndex As Integer = 0 To dtbqnr.DefaultView.Count - 1

                        Dim itemnode01 As XmlElement = doc.CreateElement(SecBQNR)
                        node02 = Serialize01(SecBQNR, dtbqnr.DefaultView.Item(intIndex).Row)
                        itemnode01 = doc.ImportNode(node02, True)

                        ' The casing here differs from the other removals, so these names only
                        ' take effect if the BQPriceAnalysisItem columns are spelled this way.
                        itemnode01.RemoveAttribute("UnitProjectId")
                        itemnode01.RemoveAttribute("Priceid")
                        itemnode01.RemoveAttribute("Treeid")
                        itemnode.AppendChild(itemnode01)
                    Next
                Next

                '托拽材料
                subres = doc.CreateElement(SecRes)
                unitNode.AppendChild(subres)

                ' The same unit filter is applied as for the summary and the BQ items.
                dtres.DefaultView.RowFilter = String.Format("UnitProjectID={0}", dtunit.Rows(intLoop).Item("ProjectID"))
                For intIndex As Integer = 0 To dtres.DefaultView.Count - 1
                    Dim resitem As XmlElement = doc.CreateElement(SecResItem)
                    Dim node02 As XmlNode = Serialize01(SecResItem, dtres.DefaultView.Item(intIndex).Row)
                    resitem = doc.ImportNode(node02, True)

                    resitem.RemoveAttribute("UnitProjectID")
                    subres.AppendChild(resitem)

                    ' The code is quoted because it is compared as a string. For example, code A01
                    ' gives "Maincode='A01'".
                    dtresusage.DefaultView.RowFilter = String.Format("Maincode='{0}'", dtres.DefaultView.Item(intIndex).Row.Item("code"))

                    For intIndex01 As Integer = 0 To dtresusage.DefaultView.Count - 1
                        Dim resitem01 As XmlElement = doc.CreateElement(SecResUsage)
                        Dim node03 As XmlNode = Serialize01(SecResUsage, dtresusage.DefaultView.Item(intIndex01).Row)
                        resitem01 = doc.ImportNode(node03, True)

                        resitem01.RemoveAttribute("UnitProjectID")
                        resitem01.RemoveAttribute("Maincode")
                        resitem.AppendChild(resitem01)
                    Next

                Next


            Next

            '---------------------------------------
            Dim writeStream As FileStream = Nothing
            Try
                ' The save only happens after the whole tree has been built.
                writeStream = New FileStream(path, FileMode.Create)
                doc.Save(writeStream)
                writeStream.Flush()
            Finally
                If writeStream IsNot Nothing Then
                    writeStream.Dispose()
                End If
            End Try

        Catch ex As Exception
            ' Errors are shown to the user as the full exception text and are not rethrown.
            MessageBox.Show(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Replaces ParentSectionName/SectionName with one SubSectionName element per row of dt.
    ''' Nothing here is caught, so any failure reaches the caller.
    ''' </summary>
    Public Shared Sub Write(ByVal fileName As String, ByVal ParentSectionName As String, ByVal SectionName As String, ByVal SubSectionName As String, ByVal dt As DataTable)
        Dim doc As New XmlDocument()


        Dim currRoot As XmlNode
        Dim path As String = fileName
        If File.Exists(path) Then

            Try
                LoadXmlFile(doc, path)
            Catch ex As XmlException
            End Try


        End If


        Dim newElement As XmlElement
        ' Both names are XPath steps from the document node, so ParentSectionName has to name the
        ' root element or a path from it.
        newElement = doc.SelectSingleNode(ParentSectionName & "/" & SectionName)
        If newElement IsNot Nothing Then
            '如果存在，那麽這個節點會被刪除
            newElement.RemoveAll()
        Else
            newElement = doc.CreateElement(SectionName)

        End If


        ' If no parent matches, currRoot is Nothing and the append throws before anything is
        ' saved.
        currRoot = doc.SelectSingleNode(ParentSectionName)
        ' AppendChild moves a node that is already in the tree, so an existing section ends up as
        ' the parent's last child.
        currRoot.AppendChild(newElement)

        ' A Nothing table still writes the section, emptied.
        If dt IsNot Nothing Then
            For intLoop As Integer = 0 To dt.Rows.Count - 1
                Dim subnode As XmlElement
                subnode = Serialize01(SubSectionName, dt.Rows(intLoop))
                Dim node As XmlNode = doc.ImportNode(subnode, True)
                newElement.AppendChild(node)
            Next
        End If

        '-------------------------------------
        Dim writeStream As FileStream = Nothing
        Try
            writeStream = New FileStream(path, FileMode.Create)
            doc.Save(writeStream)
            writeStream.Flush()
        Finally
            If writeStream IsNot Nothing Then
                writeStream.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Adds one element for the row without clearing the section, so repeated calls accumulate
    ''' rows. Like the table overload, it lets errors reach the caller.
    ''' </summary>
    Public Shared Sub Write(ByVal fileName As String, ByVal ParentSectionName As String, ByVal SectionName As String, ByVal SubSectionName As String, ByVal dr As DataRow)
        Dim doc As New XmlDocument()
        Dim currRoot As XmlNode
        Dim path As String = fileName
        If File.Exists(path) Then

            Try
                LoadXmlFile(doc, path)
            Catch ex As XmlException
            End Try


        End If


        Dim newElement As XmlElement

        newElement = doc.SelectSingleNode(ParentSectionName & "/" & SectionName)
        ' A new section is created only when none exists yet.
        If newElement Is Nothing Then
            newElement = doc.CreateElement(SectionName)
        End If

        Dim nodes As XmlNodeList
        nodes = doc.SelectNodes(ParentSectionName)
        Dim node1 As XmlNode
        ' The section goes under the last element that matches ParentSectionName. An existing
        ' section found elsewhere is moved there. With no match, node1 is Nothing and the append
        ' throws.
        node1 = nodes.Item(nodes.Count - 1)
        node1.AppendChild(newElement)

        Dim subnode As XmlElement
        ' Serialize01 returns an element from another document, so it is imported before being
        ' appended.
        subnode = Serialize01(SubSectionName, dr)


        Dim node As XmlNode = doc.ImportNode(subnode, True)
        newElement.AppendChild(node)


        '-------------------------------------
        Dim writeStream As FileStream = Nothing
        Try
            writeStream = New FileStream(path, FileMode.Create)
            doc.Save(writeStream)
            writeStream.Flush()
        Finally
            If writeStream IsNot Nothing Then
                writeStream.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Attribute and AttributeValue are paired by index, so AttributeValue needs at least as many
    ''' entries as Attribute. When isNothing is True, the section is only emptied or created.
    ''' </summary>
    Public Shared Sub Write(ByVal fileName As String, ByVal ParentSectionName As String, ByVal SectionName As String, ByVal Attribute As String(), ByVal AttributeValue As String(), Optional ByVal isNothing As Boolean = False)
        Dim doc As New XmlDocument()
        Dim currRoot As XmlNode

        Dim path As String = fileName
        If File.Exists(path) Then

            Try
                LoadXmlFile(doc, path)
            Catch ex As XmlException
            End Try


        End If


        Dim newElement As XmlElement

        newElement = doc.SelectSingleNode(ParentSectionName & "/" & SectionName)
        ' An existing section is emptied, attributes included, and left where it is. The given
        ' attributes are then set on it, as on a new section.
        If newElement IsNot Nothing Then
            '如果存在，那麽這個節點會被刪除
            newElement.RemoveAll()
        Else
            newElement = doc.CreateElement(SectionName)

            ' A new section needs its parent to exist; if it is missing, the append throws.
            currRoot = doc.SelectSingleNode(ParentSectionName)
            currRoot.AppendChild(newElement)
        End If
        If isNothing = False Then
            If Attribute IsNot Nothing Then
                For i As Integer = 0 To Attribute.Length - 1
                    newElement.SetAttribute(Attribute(i), AttributeValue(i))
                Next
            End If
        End If


        '-------------------------------------
        Dim writeStream As FileStream = Nothing
        Try
            writeStream = New FileStream(path, FileMode.Create)
            doc.Save(writeStream)
            writeStream.Flush()
        Finally
            If writeStream IsNot Nothing Then
                writeStream.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' 用給定的key來讀取配置文件
    ''' </summary>
    ''' <param name="sectionName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Read(ByVal sectionName As String) As Object
        ' This is the same file that the single-argument Write uses.
        Dim fileName As String = Application.StartupPath() & "\" & m_defaultFileName

        Return Read(fileName, sectionName)
    End Function

    ''' <summary>
    ''' Returns Nothing when the file or section is missing or when anything fails, since every
    ''' exception is swallowed.
    ''' </summary>
    Public Shared Function Read(ByVal fileName As String, ByVal sectionName As String) As Object
        Dim doc As New XmlDocument()
        Dim path As String = fileName

        Dim result As Object = Nothing

        Try
            If File.Exists(path) Then

                LoadXmlFile(doc, path)
            Else
                Return Nothing
            End If

            Dim section As XmlNode = doc.SelectSingleNode("/ConstructProject/" & sectionName)
            If section Is Nothing Then
                Return Nothing
            End If
            section = section.CloneNode(True)

            Dim encryptedData As XmlNode = section.SelectSingleNode("encryptedData")
            Dim content As String = ""

            Dim realSection As XmlNode
            If encryptedData IsNot Nothing Then
                ' The wrapper's inner XML is parsed again inside a fresh element named after the
                ' section. Its first child is the value element.
                content = encryptedData.InnerXml


                Dim newDoc As XmlDocument = New XmlDocument()
                Dim newSec As XmlNode = newDoc.CreateElement(sectionName)
                newSec.InnerXml = content
                newDoc.AppendChild(newSec)
                realSection = newDoc.FirstChild.FirstChild
            Else
                ' Without the wrapper, the value element is the section's first child, as Write
                ' stores it.
                realSection = section.FirstChild
            End If


            result = Create(realSection)
        Catch ex As Exception
        End Try
        Return result
    End Function

    Private Shared Sub LoadXmlFile(ByVal doc As XmlDocument, ByVal fileName As String)
        Dim readStream As FileStream = Nothing
        Try
            readStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            ' With no resolver, Load does not fetch external DTDs or entities.
            doc.XmlResolver = Nothing
            doc.Load(readStream)
        Finally
            If readStream IsNot Nothing Then
                readStream.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Turns a row into an empty element named section, with one string attribute per column.
    ''' Values are formatted by VB concatenation, so DBNull becomes "" and numbers follow the
    ''' current culture. The section and column names must be valid XML names, or LoadXml or
    ''' SetAttribute throws. The element belongs to its own document, so callers import it.
    ''' </summary>
    Private Shared Function Serialize01(ByVal section As String, ByVal row As DataRow) As XmlElement
        Dim stringWriter As New System.IO.StringWriter(CultureInfo.CurrentUICulture)
        Dim xmlWriter As New XmlTextWriter(stringWriter)
        xmlWriter.WriteStartElement(section)
        xmlWriter.WriteEndElement()
        xmlWriter.Flush()
        Dim doc As New XmlDocument()
        doc.LoadXml(stringWriter.ToString())

        '生成XML節點...
        Dim newSection As XmlElement = doc.DocumentElement

        For intLoop As Integer = 0 To row.Table.Columns.Count - 1
            ' A table with no columns gives an element without attributes.
            newSection.SetAttribute(row.Table.Columns(intLoop).ColumnName, row.Item(intLoop) & "")
        Next

        Return newSection
    End Function
    ''' <summary>
    ''' Returns the document element of the XmlSerializer output for the value's runtime type. It is
    ''' owned by a new document, so callers must import it.
    ''' </summary>
    Private Shared Function Serialize(ByVal value As Object) As XmlNode

        Dim serializer As New XmlSerializer(value.GetType())
        Dim stringWriter As New System.IO.StringWriter(CultureInfo.CurrentUICulture)
        Dim xmlWriter As New XmlTextWriter(stringWriter)
        Monitor.Enter(serializer)

        Try
            serializer.Serialize(xmlWriter, value)
        Finally
            Monitor.Exit(serializer)
        End Try

        xmlWriter.Flush()
        Dim doc As New XmlDocument()
        doc.LoadXml(stringWriter.ToString())

        '生成XML節點...
        Dim newSection As XmlElement = doc.DocumentElement

        Return newSection
    End Function

    ''' <summary>
    ''' Expects the value element written by Write. Its type attribute names the type, and its first
    ''' child is the serialized object. Type.GetType is told to throw when the type cannot be found,
    ''' and Read's catch turns that into Nothing.
    ''' </summary>
    Private Shared Function Create(ByVal section As XmlNode) As Object
        Dim node As XmlNode = section
        Dim type As Type = Type.GetType(node.Attributes("type").Value, True)

        Dim serializer As New XmlSerializer(type)
        Dim ret As Object = Nothing
        Monitor.Enter(serializer)

        Try
            ' Only the first child node is read, so a comment or whitespace node before the object
            ' element would be taken in its place.
            ret = serializer.Deserialize(New XmlNodeReader(node.ChildNodes(0)))
        Finally
            Monitor.Exit(serializer)
        End Try

        Return ret
    End Function

End Class
End Namespace
