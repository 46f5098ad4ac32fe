' Builds a lookup of product-type descriptors from an XML file. MotorProductTypes.Load empties
' itself, reads the file into a DataSet and turns each row of its "MotorProductTypes" table into a
' MotorProductType. That constructor overwrites its defaults only with non-empty column values and
' collects suffix strings from the row's child rows. Finished descriptors are stored under their
' enum value, so at most one descriptor exists per product type.
Imports System.IO
Imports System.Xml
Imports System.Data
Imports System.Windows.Forms

Public Class MotorProductType
    ' contains one member of the product type enum, it's name, groupPrefix and any groupSuffix's

    ' New class to hold information about product types and also be the
    ' basis for adding more productTypes via XML file

    Public Property Name As String = "Unknown"
    Public Property Type As UserMemory.ProductTypes = UserMemory.ProductTypes.NONE
    Public Property GroupPrefix As String = String.Empty
    Public Property GroupSuffix As List(Of String) = New List(Of String)
    Public Property ImageName As String = String.Empty

    Public Sub New(row As DataRow)
        If Not String.IsNullOrEmpty(row("NAME")) Then
            Name = CType(row("NAME"), String)
        End If
        ' Type changes only when all three checks pass: the text is non-empty, it parses as an
        ' integer, and that integer is defined in the enum. Text such as "abc", or a number with
        ' no enum member, leaves Type at NONE.
        If Not String.IsNullOrEmpty(row("MOTOR_PRODUCT_TYPE")) AndAlso Integer.TryParse(CType(row("MOTOR_PRODUCT_TYPE"), String), Nothing) AndAlso [Enum].IsDefined(GetType(UserMemory.ProductTypes), CInt(row("MOTOR_PRODUCT_TYPE"))) Then
            Type = CType(CInt(row("MOTOR_PRODUCT_TYPE")), UserMemory.ProductTypes)
        End If
        If Not String.IsNullOrEmpty(row("GROUP_PREFIX")) Then
            GroupPrefix = CType(row("GROUP_PREFIX"), String)
        End If
        ' When the DataSet has no relation of this name, GroupSuffix stays an empty list.
        ' Otherwise the first column of each child row becomes one suffix, in child-row order.
        Dim relation As DataRelation = row.Table.ChildRelations("MotorProductTypes_GROUP_SUFFIX")
        If Not relation Is Nothing Then
            For Each childRow As DataRow In row.GetChildRows(relation)
                GroupSuffix.Add(CType(childRow(0), String))
            Next childRow
        End If
        If Not String.IsNullOrEmpty(row("IMAGE_NAME")) Then
            ImageName = CType(row("IMAGE_NAME"), String)
        End If
    End Sub
End Class

Public Class MotorProductTypes
    Inherits Dictionary(Of UserMemory.ProductTypes, MotorProductType)

    Public Sub New()
    End Sub


    Public Function Load(fileName As String) As Boolean
        Dim Loaded As Boolean = False

        Try
            ' Clearing first means a missing or unreadable file leaves the dictionary empty rather
            ' than holding entries from an earlier load.
            Me.Clear()
            ' A relative name is resolved against the application folder, not the working
            ' directory; a rooted one is taken as it is.
            Dim FileInf As FileInfo = New FileInfo(Path.Combine(Application.StartupPath, fileName))
            ' A missing file is not an error: the method skips the read and returns False.
            If FileInf.Exists() = True Then

                Dim DS As DataSet = New DataSet
                Dim XMLReader As XmlTextReader = New XmlTextReader(Path.Combine(Application.StartupPath, fileName))
                ' With no resolver, the reader does not fetch external resources that the XML
                ' refers to.
                XMLReader.XmlResolver = Nothing
                DS.ReadXml(XMLReader)
                XMLReader.Close()
                ' Loaded turns True as soon as the DataSet is filled, before any row is processed.
                ' An exception while building entries therefore still returns True, with whatever
                ' entries were added up to that point.
                Loaded = True
                For Each motorProdRow As DataRow In DS.Tables("MotorProductTypes").Rows
                    Dim motorProdType As New MotorProductType(motorProdRow)

                    ' Dictionary.Add throws on a duplicate key. If two rows give the same Type,
                    ' including two rows that both fell back to NONE, the Catch below ends the
                    ' loop at the second row.
                    If [Enum].IsDefined(GetType(UserMemory.ProductTypes), motorProdType.Type) Then
                        Me.Add(motorProdType.Type, motorProdType)
                    End If
                Next

            End If


        Catch ex As Exception

        End Try
        ' Every exception is swallowed, so the return value only reports whether the XML file was
        ' read.
        Return Loaded
    End Function
End Class
