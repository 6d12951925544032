' Stand-in for Crystal Reports' engine (CrystalDecisions), a report renderer that is not rebuilt:
' only what the module's typed report classes need to compile. Reports are requested through
' BizCubeMain.PrintMain, whose stand-in viewer names the report and its parameters.
Namespace CrystalDecisions.Shared
    Public Interface IParameterField
    End Interface

    Public Class RequestContext
    End Class

    Public Class ExportOptions
    End Class
End Namespace

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Inherits System.ComponentModel.Component

        Private ReadOnly _ReportDefinition As New ReportDefinition
        Private ReadOnly _DataDefinition As New DataDefinition

        Public ReadOnly Property ReportDefinition As ReportDefinition
            Get
                Return _ReportDefinition
            End Get
        End Property

        Public ReadOnly Property DataDefinition As DataDefinition
            Get
                Return _DataDefinition
            End Get
        End Property
    End Class

    Public Class ReportClass
        Inherits ReportDocument

        ''' <summary>
        ''' These are plain stored properties, so setting ResourceName loads nothing here. In
        ''' Crystal Reports, ReportClass loads the embedded report named by ResourceName.
        ''' </summary>
        Public Overridable Property ResourceName As String
        Public Overridable Property NewGenerator As Boolean
        Public Overridable Property FullResourceName As String
    End Class

    Public Class ReportDefinition
        Public ReadOnly Property Sections As New Sections
    End Class

    Public Class Section
    End Class

    ''' <summary>The report's sections by index.</summary>
    Public Class Sections
        Private ReadOnly Items As New Dictionary(Of Integer, Section)

        Default Public ReadOnly Property Item(ByVal index As Integer) As Section
            Get
                ' Any index yields a Section, which is created empty on first use and then kept.
                ' Crystal Reports' collection holds only the report's real sections.
                If Not Items.ContainsKey(index) Then Items(index) = New Section
                Return Items(index)
            End Get
        End Property
    End Class

    Public Class DataDefinition
        Public ReadOnly Property ParameterFields As New ParameterFieldDefinitions
    End Class

    Public Class ParameterFieldDefinition
        Implements Global.CrystalDecisions.Shared.IParameterField
    End Class

    ''' <summary>The report's parameter fields by index.</summary>
    Public Class ParameterFieldDefinitions
        Private ReadOnly Items As New Dictionary(Of Integer, ParameterFieldDefinition)

        Default Public ReadOnly Property Item(ByVal index As Integer) As ParameterFieldDefinition
            Get
                ' As with Sections, any index yields an empty parameter field, created on first
                ' use. Crystal Reports lists only the report's defined parameters.
                If Not Items.ContainsKey(index) Then Items(index) = New ParameterFieldDefinition
                Return Items(index)
            End Get
        End Property
    End Class

End Namespace

Namespace CrystalDecisions.ReportSource
    Public Interface ICachedReport
        Property IsCacheable As Boolean
        Property ShareDBLogonInfo As Boolean
        Property CacheTimeOut As TimeSpan
        Function CreateReport() As Global.CrystalDecisions.CrystalReports.Engine.ReportDocument
        Function GetCustomizedCacheKey(ByVal request As Global.CrystalDecisions.Shared.RequestContext) As String
    End Interface

    Public Class CachedReportConstants
        Public Shared ReadOnly DEFAULT_TIMEOUT As TimeSpan = TimeSpan.FromHours(48)
    End Class
End Namespace
