Imports Microsoft.Data.SqlClient
Imports GallaTor.TimeDateHelpers

Namespace Objets.Arsoe

    ''' <summary>
    ''' A lactation: its number, calving date, length in days and its 305-day references (milk in
    ''' kg, TB and TA in tenths of g/kg).
    ''' </summary>
    Public Class BaseLactation
        Friend Sub New(dRow As DataRow)
            NumLactation = CShort(dRow("NumLact"))
            DateVelage = DateOnlyHelper.FromDB(dRow, "DtVelage")
            Duree = CShort(dRow("Duree"))
            Ref305Lait = CInt(dRow("Ref305Lait"))
            Ref305TB = CShort(dRow("Ref305TB"))
            Ref305TA = CShort(dRow("Ref305TA"))
        End Sub

        Public ReadOnly Property NumLactation As Short
        Public ReadOnly Property DateVelage As DateOnly
        Public ReadOnly Property Duree As Short
        Public ReadOnly Property Ref305Lait As Integer
        Public ReadOnly Property Ref305TB As Short
        Public ReadOnly Property Ref305TA As Short

        Friend Shared Function LoadAll(numero As IdentifiantBovin, registre As String) As IEnumerable(Of BaseLactation)
            Dim dTable = ArsoeData.ReadTable("ede.sp_getcol_ARSOE_LACTATIONS", numero, New SqlParameter("@Registre", registre))
            Return dTable.Rows.Cast(Of DataRow)().Select(Function(r) New BaseLactation(r)).ToList()
        End Function
    End Class

    ''' <summary>The lactations of the general register.</summary>
    Public NotInheritable Class LactationCollection
        Private Sub New()
        End Sub

        Public Shared Function Load(numero As IdentifiantBovin) As IEnumerable(Of BaseLactation)
            Return BaseLactation.LoadAll(numero, "A")
        End Function
    End Class

    ''' <summary>The lactations of the Vosgienne register.</summary>
    Public NotInheritable Class LactationVosgienneCollection
        Private Sub New()
        End Sub

        Public Shared Function Load(numero As IdentifiantBovin) As IEnumerable(Of BaseLactation)
            Return BaseLactation.LoadAll(numero, "V")
        End Function
    End Class

    ''' <summary>A test-day: its date, the milk of the day in tenths of kg, and its state ("T": dry).</summary>
    Public NotInheritable Class ObservationLaitiere
        Friend Sub New(dRow As DataRow)
            DateControle = DateOnlyHelper.FromDB(dRow, "DtControle")
            Lait = CInt(dRow("Lait"))
            CodeEtat = ArsoeData.Text(dRow, "CodeEtat")
        End Sub

        Public ReadOnly Property DateControle As DateOnly
        Public ReadOnly Property Lait As Integer
        Public ReadOnly Property CodeEtat As String
    End Class

    Public NotInheritable Class ObservationLaitiereCollection
        Private Sub New()
        End Sub

        ''' <summary>The test-days of one lactation of the animal.</summary>
        Public Shared Function Load(numero As IdentifiantBovin, numLactation As Short) As IEnumerable(Of ObservationLaitiere)
            Dim dTable = ArsoeData.ReadTable("ede.sp_getcol_ARSOE_CONTROLES", numero, New SqlParameter("@NumLact", numLactation))
            Return dTable.Rows.Cast(Of DataRow)().Select(Function(r) New ObservationLaitiere(r)).ToList()
        End Function
    End Class

    ''' <summary>An end of gestation (a calving) of the animal.</summary>
    Public Class BaseFinGestation
        Private Sub New(dRow As DataRow)
            DateFinGestation = DateOnlyHelper.FromDB(dRow, "DtFinGestation")
        End Sub

        Public ReadOnly Property DateFinGestation As DateOnly

        ''' <summary>
        ''' The latest end of gestation on or before the date (any date when it is the default)
        ''' from a register: A general, V Vosgienne, M the calvings due in the last month.
        ''' </summary>
        Friend Shared Function LoadDerniere(numero As IdentifiantBovin, registre As String, dateLimite As DateOnly) As BaseFinGestation
            Dim dRow = ArsoeData.ReadRow("ede.sp_get_ARSOE_FIN_GESTATION", numero, New SqlParameter("@Registre", registre),
                                         New SqlParameter("@DtLimite", If(dateLimite = Nothing, CObj(DBNull.Value), dateLimite)))
            Return If(dRow Is Nothing, Nothing, New BaseFinGestation(dRow))
        End Function
    End Class

    Public NotInheritable Class FinGestation
        Private Sub New()
        End Sub

        Public Shared Function LoadDerniere(numero As IdentifiantBovin, dateLimite As DateOnly) As BaseFinGestation
            Return BaseFinGestation.LoadDerniere(numero, "A", dateLimite)
        End Function
    End Class

    Public NotInheritable Class FinGestationVosgienne
        Private Sub New()
        End Sub

        Public Shared Function LoadDerniere(numero As IdentifiantBovin, dateLimite As DateOnly) As BaseFinGestation
            Return BaseFinGestation.LoadDerniere(numero, "V", dateLimite)
        End Function
    End Class

    ''' <summary>The calving due for an animal in the last month of gestation.</summary>
    Public NotInheritable Class FinGestationDernierMois
        Private Sub New()
        End Sub

        Public Shared Function Load(numero As IdentifiantBovin) As BaseFinGestation
            Return BaseFinGestation.LoadDerniere(numero, "M", Nothing)
        End Function
    End Class

End Namespace
