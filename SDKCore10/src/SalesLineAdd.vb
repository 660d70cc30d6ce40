''' <summary>
''' Holds the input for adding one sales line: item and class references, two descriptions, a
''' quantity and a rate. Each value sits in a private field behind a property that stores and
''' returns it unchanged. The constructor sets the strings to empty and the rate to zero; unlike the
''' Ret classes shown, this class has no database loading or XML building.
''' </summary>
Public Class SalesLineAdd
    Private m_ItemRef_ListID As String
    Private m_ItemRef_FullName As String
    Private m_Desc As String
    ''' <summary>
    ''' CountType is assigned 0.0 in the constructor and is otherwise only passed through the
    ''' Quantity property.
    ''' </summary>
    Private m_Quantity As CountType
    Private m_rate As Decimal
    Private m_ClassRef_ListID As String
    Private m_ClassRef_FullName As String
    Private m_Desc2 As String


    Sub New()
        m_ItemRef_ListID = ""
        m_ItemRef_FullName = ""
        m_Desc = ""
        m_Quantity = 0.0
        m_rate = 0.0
        m_ClassRef_ListID = ""
        m_ClassRef_FullName = ""
        m_Desc2 = ""

    End Sub
    ''' <summary>
    ''' The setters do no validation, so Nothing or any text replaces the empty-string default as
    ''' given.
    ''' </summary>
    Public Property ItemRef_ListID As String
        Get
            Return m_ItemRef_ListID
        End Get
        Set(value As String)
            m_ItemRef_ListID = value
        End Set
    End Property
    Public Property ItemRef_FullName As String
        Get
            Return m_ItemRef_FullName
        End Get
        Set(value As String)
            m_ItemRef_FullName = value
        End Set
    End Property
    Public Property Desc As String
        Get
            Return m_Desc
        End Get
        Set(value As String)
            m_Desc = value
        End Set
    End Property
    Public Property Quantity As CountType
        Get
            Return m_Quantity
        End Get
        Set(value As CountType)
            m_Quantity = value
        End Set
    End Property
    ''' <summary>
    ''' Lower-case, like its backing field; the Decimal starts at 0 and accepts any value, including
    ''' negatives.
    ''' </summary>
    Public Property rate As Decimal
        Get
            Return m_rate
        End Get
        Set(value As Decimal)
            m_rate = value
        End Set
    End Property
    Public Property ClassRef_ListID As String
        Get
            Return m_ClassRef_ListID
        End Get
        Set(value As String)
            m_ClassRef_ListID = value
        End Set
    End Property
    Public Property ClassRef_FullName As String
        Get
            Return m_ClassRef_FullName
        End Get
        Set(value As String)
            m_ClassRef_FullName = value
        End Set
    End Property
    Public Property Desc2 As String
        Get
            Return m_Desc2
        End Get
        Set(value As String)
            m_Desc2 = value
        End Set
    End Property
End Class
