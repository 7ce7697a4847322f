' Loads an XML file from a path and moves flat name-to-text pairs between a dictionary and the
' child elements of one node. ReadXML returns those children, and WriteXML overwrites them or
' appends a new node, then saves over the file.
Imports System.Xml

Public Class comXML

    Public Shared Function ReadXML(ByVal inXML As String, ByVal inNode As String) As Dictionary(Of String, String)
        Dim xmlDoc As New XmlDocument()
        ' With no resolver, external DTDs and entities are not fetched during Load.
        xmlDoc.XmlResolver = Nothing
        Dim outValue As New Dictionary(Of String, String)

        ' ﾉｰﾄﾞﾘｽﾄ
        Dim nl As XmlNodeList

        Try
            xmlDoc.Load(inXML)

            ' Only the first match of the root-based path is read.
            nl = xmlDoc.SelectNodes("/" & inNode)

            ' ノードリスト取得
            For Each node As XmlNode In nl(0).ChildNodes
                ' 戻り値へ設定
                outValue.Add(node.Name, node.InnerText)
            Next

            ReadXML = outValue

        Catch ex As Exception
            ' Any failure, such as no matching node or a duplicate child name in Add, returns the
            ' pairs gathered so far, possibly none.
            ReadXML = outValue
        End Try
    End Function
    Public Shared Sub WriteXML(ByVal inXML As String, ByVal inPNode As String, ByVal inNode As String, ByVal inValue As Dictionary(Of String, String))
        Dim xmlDoc As New XmlDocument()
        xmlDoc.XmlResolver = Nothing

        ' ノードオブジェクト
        Dim node As XmlElement
        Dim subNode As XmlElement
        Dim nodeList As XmlNodeList

        xmlDoc.Load(inXML)

        nodeList = xmlDoc.SelectNodes("/" & inPNode & "/" & inNode)

        If nodeList.Count <> 0 Then
            For Each rNode As XmlNode In nodeList(0).ChildNodes
                '書きこみ
                rNode.InnerText = inValue.Item(rNode.Name)
            Next

        Else
            nodeList = xmlDoc.SelectNodes("/" & inPNode)
            node = xmlDoc.CreateElement(inNode)
            For Each kvp As KeyValuePair(Of String, String) In inValue
                subNode = xmlDoc.CreateElement(kvp.Key)
                subNode.InnerText = kvp.Value
                node.AppendChild(subNode)
            Next
            ' The new node goes under the first inPNode match.
            nodeList(0).AppendChild(node)

        End If

        xmlDoc.Save(inXML)

    End Sub
End Class
