Imports Lordaren.Core.Data
Imports Npgsql

''' <summary>
''' Points the library at this machine's PostgreSQL and runs the SQL that the tests use to put in
''' and take out their own rows.
''' </summary>
Friend Module Db

    ''' <summary>This machine's PostgreSQL; PGPORT, when set, gives another port.</summary>
    Friend ReadOnly Port As Integer = CInt(If(Environment.GetEnvironmentVariable("PGPORT"), "5432"))

    Friend ReadOnly Serveur As New ServeurSql("127.0.0.1", Port)

    Private ReadOnly _Verrou As New Object

    ''' <summary>
    ''' Sets the context the workers read and puts in the test breeds T1 and T2, the entry and exit
    ''' causes and the CL sector T01 before any test can read those lists, which are loaded once per
    ''' process; call first in every test that reaches the database.
    ''' </summary>
    Friend Sub Connecter()
        SyncLock _Verrou
            If Lordaren.Elevage.Objets.Contexte IsNot Nothing Then Return
            Ede("INSERT INTO ref.V_RACE (CORABO, LIBELO, DUGEST, TYRACE, TypeProduction) VALUES
                 ('T1', 'Race T1', 283, 'V', 1), ('T2', 'Race T2', 280, 'L', 2) ON CONFLICT DO NOTHING")
            Ede("INSERT INTO belterex.RFSIPG_CauseEntree VALUES ('A', 'Achat'), ('N', 'Naissance') ON CONFLICT DO NOTHING;
                 INSERT INTO belterex.RFSIPG_CauseSortie VALUES ('B', 'Boucherie'), ('V', 'Vente') ON CONFLICT DO NOTHING")
            Ede("INSERT INTO ref.CL_SECTEUR (Secteur, Controleur, NomControleur, Nom, Prenom) VALUES
                 ('T01', '67T01', 'DURAND P', 'Durand', 'Paul') ON CONFLICT DO NOTHING")
            Lordaren.Elevage.Objets.Contexte = New Lordaren.Elevage.Objets.ContexteExecution(Serveur)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Runs sql on database as majic; $1, $2… take the values in order.
    ''' </summary>
    Friend Sub Executer(database As String, sql As String, ParamArray values As Object())
        Using cnx As New NpgsqlConnection($"Host=127.0.0.1;Port={Port};Database={database};Username=majic;Password=<password>"),
              cmd As New NpgsqlCommand(sql, cnx)
            For Each v In values
                cmd.Parameters.Add(New NpgsqlParameter With {.Value = If(v, DBNull.Value)})
            Next
            cnx.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Friend Sub Ede(sql As String, ParamArray values As Object())
        Executer("EDE", sql, values)
    End Sub

    ''' <summary>
    ''' A national number no other test uses.
    ''' </summary>
    Friend Function NouveauNumero() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

End Module
