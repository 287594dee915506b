' Loads connection settings from an XML file into two DataTables and writes them back in the same
' shape. The constructor defines the columns and then calls LoadConnectionSettings. That method
' clears both tables, fills ConnectionMaster with one row of pooling settings from the Connections
' element, and fills ConnectionDetail with one row per Definition element. CreateXML writes a
' DataSet holding tables with those names to a file named after the assembly in the application
' folder, using the element layout the loaders read.
Imports System.Xml

Public Class SmartDaConnection
    Public Property DaConnectionFile() As String
    Public Property DtMaster() As DataTable
    Public Property DtConnection() As DataTable

    Public Sub New(ByVal strDaConFile As String)
        ' Column names must equal the XML element names, because both loaders index columns by
        ' element name. Table names must equal the names CreateXML looks up in its DataSet.
        DtMaster = New DataTable("ConnectionMaster")
        DtConnection = New DataTable("ConnectionDetail")

        With DtMaster
            .Columns.Add("PoolingEnabled", GetType(String))
            .Columns.Add("PoolingBehavior", GetType(String))
            .Columns.Add("MaxPoolSize", GetType(Integer))
            .Columns.Add("WaitIntervalSeconds", GetType(Integer))
            .Columns.Add("PoolTimeoutSeconds", GetType(Integer))
        End With

        With DtConnection
            .Columns.Add("Name", GetType(String))
            .Columns.Add("ConnectionString", GetType(String))
            .Columns.Add("Default", GetType(String))
            .Columns.Add("Description", GetType(String))
            .Columns.Add("ConnectionType", GetType(String))
        End With

        Me.DaConnectionFile = strDaConFile

        ' Loading runs inside the constructor, so a missing or malformed file makes construction
        ' throw.
        LoadConnectionSettings()
    End Sub

    Public Sub LoadConnectionSettings()
        ' Clearing first lets callers run LoadConnectionSettings again to reload the file without
        ' duplicating rows.
        DtMaster.Rows.Clear()
        DtConnection.Rows.Clear()

        LoadMaster()
        LoadDetail()
    End Sub

    Private Sub LoadMaster()
        Dim xmlDoc As XmlDocument = New XmlDocument
        ' Each loader opens and parses the whole file on its own.
        xmlDoc.Load(Me.DaConnectionFile)

        Dim xmlNList As XmlNodeList = xmlDoc.GetElementsByTagName("Connections")
        Dim xmlNDetail As System.Xml.XmlNodeList
        Dim bFirstDetail As Boolean
        ' One row is shared across all Connections elements, so when several exist, later values
        ' overwrite earlier ones. When none exist, a row of DBNull values is still added.
        Dim drMaster As DataRow = DtMaster.NewRow

        Dim xmlN As XmlNode
        For Each xmlN In xmlNList
            xmlNDetail = xmlN.ChildNodes
            bFirstDetail = True
            Dim N1 As Xml.XmlNode
            For Each N1 In xmlNDetail
                If bFirstDetail Then bFirstDetail = False
                ' Only these direct children are copied, so the nested Definitions element is
                ' skipped here. The Integer columns convert InnerText, so a non-numeric
                ' MaxPoolSize throws; an empty one stays DBNull.
                If N1.Name.Equals("PoolingEnabled") Or _
                N1.Name.Equals("PoolingBehavior") Or _
                N1.Name.Equals("MaxPoolSize") Or _
                N1.Name.Equals("WaitIntervalSeconds") Or _
                N1.Name.Equals("PoolTimeoutSeconds") Then
                    If N1.InnerText <> "" Then drMaster.Item(N1.Name) = N1.InnerText
                End If
            Next
        Next
        DtMaster.Rows.Add(drMaster)
    End Sub

    Private Sub LoadDetail()

        Dim xmlDoc As XmlDocument = New XmlDocument
        xmlDoc.Load(Me.DaConnectionFile)

        ' GetElementsByTagName searches the whole document, so Definition elements are found at
        ' any depth, not only under Definitions.
        Dim xmlNList As XmlNodeList = xmlDoc.GetElementsByTagName("Definition")
        Dim xmlNDetail As System.Xml.XmlNodeList
        Dim bFirstDetail As Boolean

        Dim xmlN As XmlNode
        For Each xmlN In xmlNList
            xmlNDetail = xmlN.ChildNodes
            bFirstDetail = True
            Dim drDetail As DataRow = DtConnection.NewRow
            Dim N1 As Xml.XmlNode
            For Each N1 In xmlNDetail
                If bFirstDetail Then bFirstDetail = False
                ' Every child element name must be a DtConnection column; an unknown element
                ' throws. Comments are skipped.
                If N1.NodeType = XmlNodeType.Element Then drDetail.Item(N1.Name) = N1.InnerText
            Next
            DtConnection.Rows.Add(drDetail)
        Next
    End Sub

    Public Shared Sub CreateXML(ByVal dsData As DataSet)
        ' The path depends only on the application folder and assembly name. For example, assembly
        ' App in folder C:\Apps writes C:\Apps\App.daConnections. It matches the loaded file only
        ' when the constructor was given that same path.
        Dim strFileName As String = String.Format("{0}\{1}{2}", My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName, ".daConnections")
        Dim xDoc As XmlTextWriter = Nothing
        Try
            xDoc = New XmlTextWriter(strFileName, System.Text.Encoding.UTF8)
            xDoc.WriteStartDocument()

            'intro comments
            xDoc.WriteComment(String.Format("Last modified : {0}", Now.ToString))

            xDoc.WriteStartElement("Connections")
            ' Only the first ConnectionMaster row is written, and the table must have at least one
            ' row or this throws. DBNull values become empty elements, which LoadMaster leaves as
            ' DBNull on reload.
            xDoc.WriteElementString("PoolingEnabled", dsData.Tables("ConnectionMaster").Rows(0).Item("PoolingEnabled").ToString)
            xDoc.WriteElementString("PoolingBehavior", dsData.Tables("ConnectionMaster").Rows(0).Item("PoolingBehavior").ToString)
            xDoc.WriteElementString("MaxPoolSize", dsData.Tables("ConnectionMaster").Rows(0).Item("MaxPoolSize").ToString)
            xDoc.WriteElementString("WaitIntervalSeconds", dsData.Tables("ConnectionMaster").Rows(0).Item("WaitIntervalSeconds").ToString)
            xDoc.WriteElementString("PoolTimeoutSeconds", dsData.Tables("ConnectionMaster").Rows(0).Item("PoolTimeoutSeconds").ToString)

            xDoc.WriteStartElement("Definitions")

            ' Catch detail
            For Each dr As DataRow In dsData.Tables("ConnectionDetail").Rows
                xDoc.WriteStartElement("Definition")
                xDoc.WriteElementString("Name", dr("Name").ToString)
                xDoc.WriteElementString("ConnectionString", dr("ConnectionString").ToString)
                xDoc.WriteElementString("Default", dr("Default").ToString)
                xDoc.WriteElementString("Description", dr("Description").ToString)
                xDoc.WriteElementString("ConnectionType", dr("ConnectionType").ToString)
                xDoc.WriteEndElement()
            Next

            ' This closes Definitions and the next call closes the Connections root, so Definition
            ' elements stay nested inside Connections.
            xDoc.WriteEndElement()

            xDoc.WriteEndElement()

            xDoc.Flush()
        Finally
            ' Closing in Finally releases the file even when a missing table or column throws
            ' partway through writing. The partly written file stays on disk.
            If xDoc IsNot Nothing Then xDoc.Close()
            xDoc = Nothing
        End Try
    End Sub
End Class
