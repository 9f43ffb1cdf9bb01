' Stands in for the ArcObjects assemblies of ArcGIS Desktop (ESRI.ArcGIS.Geodatabase and
' DataSourcesFile), which are not to be had here. Shapefiles are read and written through
' NetTopologySuite.IO.Esri.Shapefile.
Imports System.IO
Imports ESRI.ArcGIS.Geodatabase
Imports NtsFeature = NetTopologySuite.Features.Feature
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Dbf.Fields
Imports NetTopologySuite.IO.Esri.Shapefiles.Writers

Namespace Geodatabase
    ''' <summary>
    ''' Opens a folder as a workspace whose feature classes are whole shapefiles held in lists, with
    ''' FID as the list index. Cursors and features read from those lists, so unlike ArcObjects
    ''' nothing is fetched from disk after Open.
    ''' </summary>
    Public Interface IWorkspaceFactory
        Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace
    End Interface

    Public Interface IWorkspace
    End Interface

    Public Interface IFeatureWorkspace
        Function OpenFeatureClass(ByVal Name As String) As IFeatureClass
    End Interface

    Public Interface IFeatureClass
        ReadOnly Property AliasName As String
        ReadOnly Property Fields As IFields
        Function Search(ByVal filter As Object, ByVal Recycling As Boolean) As IFeatureCursor
    End Interface

    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(ByVal Index As Integer) As IField
        Function FindField(ByVal Name As String) As Integer
    End Interface

    Public Interface IField
        ReadOnly Property Name As String
    End Interface

    Public Interface IFeatureCursor
        ReadOnly Property Fields As IFields
        Function NextFeature() As IFeature
    End Interface

    Public Interface IFeature
        ReadOnly Property Value(ByVal Index As Integer) As Object
    End Interface

    ''' <summary>The ids (FID) of the selected features of a layer.</summary>
    Public Interface ISelectionSet
        Inherits ICollection(Of Integer)
    End Interface

    ''' <summary>
    ''' As a HashSet it keeps one entry per FID, and, unlike ArcObjects' ISelectionSet, it is itself
    ''' a .NET collection that callers add to and clear directly.
    ''' </summary>
    Friend Class SelectionSet
        Inherits HashSet(Of Integer)
        Implements ISelectionSet
    End Class
End Namespace

Namespace DataSourcesFile
    Public Class ShapefileWorkspaceFactoryClass
        Implements IWorkspaceFactory

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            Return New ShapefileWorkspace(fileName)
        End Function
    End Class

    ''' <summary>A folder of shapefiles.</summary>
    Friend Class ShapefileWorkspace
        Implements IWorkspace, IFeatureWorkspace
        Private ReadOnly m_folder As String

        Public Sub New(ByVal folder As String)
            m_folder = folder
        End Sub

        Public Function OpenFeatureClass(ByVal Name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            Return ShapefileFeatureClass.Open(Path.Combine(m_folder, Name & ".shp"))
        End Function
    End Class

    ''' <summary>
    ''' A shapefile held in memory. Its fields are FID (the record number from 0), Shape, then the
    ''' fields of its .dbf.
    ''' </summary>
    Friend Class ShapefileFeatureClass
        Implements IFeatureClass, IFields
        Public Property AliasName As String Implements IFeatureClass.AliasName
        Friend ReadOnly ShapeType As ShapeType
        Friend ReadOnly DbfFields As DbfField()
        Friend ReadOnly Projection As String
        Friend ReadOnly Features As List(Of NtsFeature)

        Friend Sub New(ByVal shapeType As ShapeType, ByVal dbfFields As DbfField(), ByVal projection As String, ByVal features As IEnumerable(Of NtsFeature))
            Me.ShapeType = shapeType
            Me.DbfFields = dbfFields
            Me.Projection = projection
            Me.Features = features.ToList()
        End Sub

        Friend Shared Function Open(ByVal shpPath As String) As ShapefileFeatureClass
            Using reader = Shapefile.OpenRead(shpPath)
                ' The constructor's ToList reads every feature before Using disposes the reader,
                ' so the class never goes back to the file.
                Return New ShapefileFeatureClass(reader.ShapeType, reader.Fields.ToArray(), reader.Projection, reader) With {.AliasName = Path.GetFileNameWithoutExtension(shpPath)}
            End Using
        End Function

        Friend Sub Save(ByVal shpPath As String)
            Using writer = Shapefile.OpenWrite(shpPath, New ShapefileWriterOptions(ShapeType, DbfFields) With {.Projection = Projection})
                writer.Write(Features)
            End Using
        End Sub

        Public ReadOnly Property Fields As IFields Implements IFeatureClass.Fields
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' The filter and Recycling are ignored: every feature comes back, each as a new object,
        ''' where ArcObjects would apply a query filter and, when recycling, reuse one feature
        ''' object.
        ''' </summary>
        Public Function Search(ByVal filter As Object, ByVal Recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            Return New ShapefileCursor(Me)
        End Function

        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return DbfFields.Length + 2
            End Get
        End Property

        Public ReadOnly Property Field(ByVal Index As Integer) As IField Implements IFields.Field
            Get
                Return New ShapefileField(If(Index = 0, "FID", If(Index = 1, "Shape", DbfFields(Index - 2).Name)))
            End Get
        End Property

        Public Function FindField(ByVal Name As String) As Integer Implements IFields.FindField
            For i = 0 To FieldCount - 1
                If String.Equals(Field(i).Name, Name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>The value of field Index of feature fid, as IFeature.Value gives it: DBNull where it is null.</summary>
        Friend Function Value(ByVal fid As Integer, ByVal Index As Integer) As Object
            If Index = 0 Then Return fid
            If Index = 1 Then Return Features(fid).Geometry
            Return If(Features(fid).Attributes(DbfFields(Index - 2).Name), DBNull.Value)
        End Function
    End Class

    Friend Class ShapefileField
        Implements IField

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String Implements IField.Name
    End Class

    ''' <summary>Goes through every feature of the class in FID order.</summary>
    Friend Class ShapefileCursor
        Implements IFeatureCursor
        Private ReadOnly m_class As ShapefileFeatureClass
        Private m_next As Integer

        Public Sub New(ByVal featureClass As ShapefileFeatureClass)
            m_class = featureClass
        End Sub

        Public ReadOnly Property Fields As IFields Implements IFeatureCursor.Fields
            Get
                Return m_class
            End Get
        End Property

        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            If m_next >= m_class.Features.Count Then Return Nothing
            m_next += 1
            Return New ShapefileFeature(m_class, m_next - 1)
        End Function
    End Class

    Friend Class ShapefileFeature
        Implements IFeature
        Private ReadOnly m_class As ShapefileFeatureClass
        Private ReadOnly m_fid As Integer

        Public Sub New(ByVal featureClass As ShapefileFeatureClass, ByVal fid As Integer)
            m_class = featureClass
            m_fid = fid
        End Sub

        Public ReadOnly Property Value(ByVal Index As Integer) As Object Implements IFeature.Value
            Get
                Return m_class.Value(m_fid, Index)
            End Get
        End Property
    End Class
End Namespace
