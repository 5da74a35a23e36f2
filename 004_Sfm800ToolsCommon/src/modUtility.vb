Imports System.Xml.Linq
Imports Sfm800DbStructure

Module modUtility


    ':CLASS:		modUtility
    ':PURPOSE:	This class implements methods to get generic programming information

#Region "Module Declarations"
    ''' <summary>
    ''' Flag attribute name; it is matched without regard to case.
    ''' </summary>
    Private Const m_strcAttributeEnabled As String = "Enabled"

    Private m_MyData As SfData = Nothing

#End Region
#Region "Module Properties"
    Public Function GetAttributeEnabled(ByVal eBase As XElement) As Boolean

        'info:  Routine returns True if the element has the enabled attribute and it is "true".

        Return GetAttributeBoolean(eBase, m_strcAttributeEnabled)

    End Function

    ''' <summary>
    ''' The first attribute with a matching name decides the result. Nothing, or a blank attribute
    ''' name, gives False.
    ''' </summary>
    Public Function GetAttributeBoolean(ByVal eBase As XElement, _
                                     ByVal strAttribute As String) As Boolean

        'info:  Routine returns True if the element has the specified attribute and it is "true" or a number other than 0.

        If (eBase IsNot Nothing) And Len(Trim(strAttribute)) > 0 Then

            For Each attr As XAttribute In eBase.Attributes

                ' XName.ToString includes any namespace, so an attribute in a namespace never
                ' matches a plain name.
                If attr.Name.ToString.Equals(strAttribute, StringComparison.InvariantCultureIgnoreCase) Then
                    Try
                        ' If IsNumeric accepts text that Double.TryParse rejects, the loop moves
                        ' on to the next attribute.
                        If IsNumeric(attr.Value) Then

                            Dim dblValue As Double

                            If Double.TryParse(attr.Value, dblValue) Then

                                ' Zero is off and any other number is on: "0.0" gives False, "-1"
                                ' gives True.
                                Select Case dblValue

                                    Case 0
                                        Return False

                                    Case Else
                                        Return True

                                End Select

                            End If

                        Else

                            Dim blnValue As Boolean

                            If Boolean.TryParse(attr.Value, blnValue) Then

                                Return blnValue

                            End If

                            ' Other text, such as "yes", gives False.
                            Return False

                        End If

                    Catch ex As Exception
                        Return False

                    End Try

                End If

            Next attr

        End If

        Return False

    End Function

    Public ReadOnly Property MyData() As SfData

        ':PURPOSE:	This property gets the reference to the system database object

        ':VARIABLES: 

        'm_MyData	            SfData		    ' (m) Reference to an SfData object, connection to database.

        ':CODE:

        Get

            ' Created on first read, then reused.
            If m_MyData Is Nothing Then

                m_MyData = New SfData()

            End If

            Return m_MyData

        End Get
    End Property

    Private m_Parameters As ChartParameters = Nothing
    Public Property Parameters As ChartParameters
        Get
            Return m_Parameters
        End Get
        Set(value As ChartParameters)
            ' Setting this also hands the same object to Common.DbConfig.
            m_Parameters = value
            Common.DbConfig = value
        End Set
    End Property

#End Region

End Module
