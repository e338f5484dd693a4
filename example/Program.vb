Imports Lordaren.Elevage.Objets
Imports Lordaren.Elevage.Objets.Belterex

''' <summary>
''' Loads the animal whose country code and national number are given on the command line from
''' this machine's PostgreSQL, and the herd of that country whose number may follow, and prints
''' what came back.
''' </summary>
Module Program

    ''' <summary>
    ''' Returns 2 for a wrong argument count, 1 when no animal matches, and 0 once the animal is
    ''' printed. A herd that is not found prints a message but does not change the exit code.
    ''' </summary>
    Function Main(args As String()) As Integer
        If args.Length < 2 OrElse args.Length > 3 Then
            Console.WriteLine("Usage: Example <code pays> <numéro national> [<numéro de cheptel>]   (ex. : Example FR 6712345678 67123456)")
            Return 2
        End If
        Contexte = New ContexteExecution(New Lordaren.Core.Data.ServeurSql("127.0.0.1", 5432))

        ' The herd reuses the animal's country code, args(0), with the third argument as its
        ' number. For example, "FR 6712345678 67123456" looks up herd FR 67123456, then animal FR
        ' 6712345678.
        If args.Length = 3 Then
            Dim chept = Cheptel.Load(New IdentifiantCheptel(args(0), args(2)))
            If chept Is Nothing Then
                Console.WriteLine("Aucun cheptel n'a le numéro {0} {1}.", args(0), args(2))
            Else
                Console.WriteLine("Cheptel          : {0}", chept.FormattedNumeroTiers)
                ' An absent current holder gives an empty name, so the holder number still prints.
                Console.WriteLine("Détenteur        : {0} {1}", chept.NumeroDetenteurActuelComplet, If(chept.DetenteurActuel Is Nothing, "", chept.DetenteurActuel.NomComplet))
                Console.WriteLine("Actif depuis le  : {0:dd/MM/yyyy}", chept.DateDebutActivite)
                Console.WriteLine("Bovins présents  : {0}", chept.NombreBovinsPresents)
            End If
        End If

        ' The animal is loaded whether or not the herd was found.
        Dim bov = Bovin.Load(New IdentifiantBovin(args(0), args(1)))
        If bov Is Nothing Then
            Console.WriteLine("Aucun bovin n'a le numéro {0} {1}.", args(0), args(1))
            Return 1
        End If
        Console.WriteLine("Bovin            : {0}", bov.IdentifiantBovinFormatted)
        Console.WriteLine("Nom              : {0}", bov.Nom)
        Console.WriteLine("Sexe             : {0}", bov.Sexe)
        Console.WriteLine("Né le            : {0:dd/MM/yyyy}", bov.DateNaissance)
        Console.WriteLine("Race             : {0}", If(bov.TypeRacialSujet Is Nothing, "", bov.TypeRacialSujet.Libelle))
        Console.WriteLine("Mère             : {0}", If(bov.MereIpg Is Nothing, "", bov.MereIpg.IdentifiantBovinFormatted))
        Console.WriteLine("Père             : {0}", If(bov.PereIpg Is Nothing, "", bov.PereIpg.IdentifiantBovinFormatted))
        ' The comparison is with the type's default value, so an unset date prints empty instead
        ' of being formatted.
        Console.WriteLine("Dernier vêlage   : {0}", If(bov.DateDernierVelage = Nothing, "", bov.DateDernierVelage.ToString("dd/MM/yyyy")))
        Return 0
    End Function

End Module
