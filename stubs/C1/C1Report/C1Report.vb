' Stand-in for the ComponentOne report component C1.C1Report.C1Report, which cannot be had.
' It holds one report definition (an XML <Report> element) by name. Load picks the <Report>
' element whose <Name> child matches from a report definition file (<Reports><Report>...);
' the definition is then drawn by the project's own report code (FentaFen.Reports.Report.Load).
Imports System.ComponentModel

Namespace C1.C1Report

    Public Class C1Report
        Inherits Component
        Implements ISupportInitialize

        Private m_definition As String = ""
        Private m_name As String = ""

        ''' <summary>
        ''' The XML text of the current report, a &lt;Report&gt; element.
        ''' </summary>
        Public Property ReportDefinition() As String
            Get
                Return m_definition
            End Get
            Set(ByVal value As String)
                m_definition = If(value, "")
            End Set
        End Property

        Public Property ReportName() As String
            Get
                Return m_name
            End Get
            Set(ByVal value As String)
                m_name = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' Loads the report named reportName from the definition file fileName. Throws when the
        ''' file holds no report of that name.
        ''' </summary>
        Public Sub Load(ByVal fileName As String, ByVal reportName As String)
            Dim doc As New XmlDocument
            doc.Load(fileName)
            For Each rpt As XmlElement In doc.GetElementsByTagName("Report")
                Dim nameNode As XmlNode = rpt.Item("Name")
                If nameNode IsNot Nothing AndAlso String.Equals(nameNode.InnerText, reportName, StringComparison.OrdinalIgnoreCase) Then
                    m_definition = rpt.OuterXml
                    m_name = nameNode.InnerText
                    Return
                End If
            Next
            Throw New ArgumentException("Report '" & reportName & "' not found in " & fileName)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace
