' Test helper: rows that each test makes for itself, written straight into the schema.
Imports System.Threading
Imports Npgsql
Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Elevage.Objets.ManifElevage

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Every helper opens its own connection through Scalar, using the same setting and default as the
''' data worker. Tests and the code under test therefore share one database. Parallel runs are
''' turned off for the assembly, because Erreurs swaps Console.Error, which is process-wide, and
''' output from two tests would otherwise mix.
''' </summary>
Friend Module Db

    ''' <summary>
    ''' The counter is seeded from the current time in milliseconds, reduced below 9,000,000,000, so
    ''' numbers differ from earlier runs against the same database. NewNumero and NewCheptel both
    ''' advance it with Interlocked.Increment, so no two calls in a run get the same counter value.
    ''' </summary>
    Private _Next As Long = (Date.UtcNow.Ticks \ TimeSpan.TicksPerMillisecond) Mod 9000000000L

    Friend Sub Exec(sql As String, ParamArray values() As Object)
        Scalar(sql, values)
    End Sub

    ''' <summary>
    ''' Values are added without names, so Npgsql binds them in order to $1, $2 and so on. Nothing
    ''' is sent as DBNull. The result is the first column of the first row, so count(*) comes back
    ''' as a Long.
    ''' </summary>
    Friend Function Scalar(sql As String, ParamArray values() As Object) As Object
        Using conn As New NpgsqlConnection(If(Environment.GetEnvironmentVariable("LORDAREN_ELEVAGE_DB"), "Host=localhost;Username=elevage;Password=elevage;Database=elevage")),
              cmd As New NpgsqlCommand(sql, conn)
            For Each v In values
                cmd.Parameters.Add(New NpgsqlParameter() With {.Value = If(v, DBNull.Value)})
            Next
            conn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A national number no other test uses.</summary>
    Friend Function NewNumero() As IdentifiantBovin
        ' While the counter is below 10,000,000,000, the Mod leaves it unchanged. ToString pads it
        ' to ten digits, so 123456789 becomes "0123456789".
        Return New IdentifiantBovin("FR", (Interlocked.Increment(_Next) Mod 10000000000L).ToString("0000000000"))
    End Function

    Friend Function NewCheptel() As String
        ' Only the last eight digits are kept, so 1234567890 gives "34567890".
        Return (Interlocked.Increment(_Next) Mod 100000000L).ToString("00000000")
    End Function

    Friend Function NewEvenement(dateManif As DateOnly) As Integer
        ' RETURNING hands back the new event's id, which Scalar returns as the single value.
        Return CInt(Scalar("INSERT INTO ede.manelv_evenements (Libelle, DtManifestation) VALUES ('Test', $1) RETURNING IdEvenement", dateManif))
    End Function

    ''' <summary>A register animal (A or V) with its genealogy: breed, dam and sire.</summary>
    Friend Sub AddBovin(registre As String, num As IdentifiantBovin, sexe As Sexe, dtNaiss As DateOnly, race As String,
                        Optional mere As IdentifiantBovin = Nothing, Optional pere As IdentifiantBovin = Nothing,
                        Optional racePere As String = Nothing, Optional dtPremierVelage As DateOnly? = Nothing)
        ' $3 is used three times: as the number, inside the name as 'NOM' plus the number, and as
        ' the work number made of its last four characters. The dam and sire fields become NULL
        ' when no parent is given, and CodeRaceInitial1 takes the race only when a dam is given.
        Exec("INSERT INTO ede.arsoe_bovins (Registre, CpBovin, Bovin, Nom, Sexe, DtNaiss, NumTravail, DtPremierVelage, RaceSujet, CpMere, NumMere, NomMere,
              CpPere, NumPere, NomPere, NomGrandPereMaternel, RacePere, CodeRaceInitial1) VALUES ($1, $2, $3, 'NOM' || $3, $4, $5, right($3, 4), $6, $7, $8, $9, 'MERE', $10, $11, 'PERE', 'GPM', $12, $13)",
             registre, num.CodePays, num.NumeroNational, CInt(sexe), dtNaiss, dtPremierVelage, race, mere?.CodePays, mere?.NumeroNational,
             pere?.CodePays, pere?.NumeroNational, racePere, If(mere Is Nothing, Nothing, race))
    End Sub

    Friend Sub AddLactation(num As IdentifiantBovin, numLact As Integer, dtVelage As DateOnly, duree As Integer, lait As Integer, tb As Integer, ta As Integer)
        ' Neither insert lists its columns, so the values must follow the table's column order.
        ' Each lactation also gets an end-of-gestation row dated at its calving, in register 'A'.
        Exec("INSERT INTO ede.arsoe_lactations VALUES ('A', $1, $2, $3, $4, $5, $6, $7, $8)", num.CodePays, num.NumeroNational, numLact, dtVelage, duree, lait, tb, ta)
        Exec("INSERT INTO ede.arsoe_fingestations VALUES ('A', $1, $2, $3)", num.CodePays, num.NumeroNational, dtVelage)
    End Sub

    Friend Sub AddControle(num As IdentifiantBovin, numLact As Integer, dtControle As DateOnly, lait As Integer, etat As String)
        ' No column list is given, so the values follow the table's column order.
        Exec("INSERT INTO ede.arsoe_controles VALUES ($1, $2, $3, $4, $5, $6)", num.CodePays, num.NumeroNational, numLact, dtControle, lait, etat)
    End Sub

    ''' <summary>A stay in a new herd with full coordinates; returns the herd number.</summary>
    Friend Function AddMouvement(num As IdentifiantBovin, dtEntree As DateOnly, Optional dtSortie As DateOnly? = Nothing) As String
        ' Each stay gets a herd created for it, with its own number. A dtSortie of Nothing is
        ' stored as NULL.
        Dim cheptel = NewCheptel()
        Exec("INSERT INTO ede.arsoe_cheptels VALUES ($1, 'EARL ' || $1, '1 rue Haute', '', '67000', 'STRASBOURG')", cheptel)
        Exec("INSERT INTO ede.arsoe_mouvements VALUES ('A', $1, $2, $3, $4, $5, 'B')", num.CodePays, num.NumeroNational, cheptel, dtEntree, dtSortie)
        Return cheptel
    End Function

    ''' <summary>A presented animal that passes validation, not saved.</summary>
    Friend Function NouveauBovin(evt As Evenement, race As String, categorie As String, Optional numLact As Short = 0) As BovinPresente
        ' The defaults are chosen to pass validation. Birth four years before the event gives 48
        ' months on the event date.
        Return New BovinPresente(evt) With {.NumeroBovin = NewNumero(), .Sexe = Sexe.Femelle, .NumeroTravail = "1234", .NomBovin = "TEST",
                                           .DateNaissance = evt.DateManifestation.AddYears(-4), .CodeRaceSujet = race, .CodeCategorie = categorie,
                                           .NumeroLactationEnCours = numLact}
    End Function

    Friend Function NouvelEvenement() As Evenement
        ' Every event gets the same fixed date, so offsets from DateManifestation, and the ages
        ' built from them, are the same on every run.
        Return Evenement.Load(NewEvenement(New DateOnly(2026, 9, 20)))
    End Function

    ''' <summary>What the action wrote to standard error.</summary>
    Friend Function Erreurs(action As Action) As String
        ' The Finally restores the previous stream even when the action throws, so later tests
        ' write to the real error stream. The text is read only after the action has finished.
        Dim previous = Console.Error
        Using writer As New IO.StringWriter()
            Console.SetError(writer)
            Try
                action()
            Finally
                Console.SetError(previous)
            End Try
            Return writer.ToString()
        End Using
    End Function

End Module
