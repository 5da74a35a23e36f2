''' <summary>
''' Exposes the module-level SfData and ChartParameters from modUtility as shared class members,
''' reading and writing straight through.
''' </summary>
Public Class Utility

    Public Shared ReadOnly Property MyData As SfData
        Get
            Return modUtility.MyData
        End Get
    End Property

    Public Shared Property Parameters As ChartParameters
        Get
            Return modUtility.Parameters
        End Get
        Set(ByVal value As ChartParameters)
            modUtility.Parameters = value
        End Set
    End Property

End Class
