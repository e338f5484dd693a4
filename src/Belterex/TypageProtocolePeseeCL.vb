' Names 43 integer codes from 0 to 42 with no gap or repeat. The numbers are set explicitly, so
' the order of the lines can change without changing any value.
Option Strict On
Option Explicit On
Option Infer Off

Namespace Belterex

    Public Enum TypageProtocolePeseeCL As Integer

        NonDefini = 0

        A11 = 1
        A12 = 2
        A9 = 3
        AR11 = 4
        AR12 = 5
        AT11 = 6
        AT12 = 7
        BR11 = 8
        BR12 = 9
        B11 = 10
        B12 = 11
        CZ11Lacto = 12
        CZ12Lacto = 13
        CZ11Compteur = 14
        CZ12Compteur = 15
        AR9 = 16
        AZ11Lacto = 17
        AZ12Lacto = 18
        BZ11Lacto = 19
        BR9 = 20
        BZ9Lacto = 21
        AZ9 = 22
        AT5 = 23
        BR8 = 24
        BR6 = 25
        BR5 = 26
        CZ9Lacto = 27
        CZ9Compteur = 28
        BZ11Compteur = 29
        BZ9Compteur = 30
        A11Compteur = 31

        ''' <summary>
        ''' Numbering continues at 32 after A11Compteur at 31; a new member would take 43 so that no
        ''' value is reused.
        ''' </summary>
        A6TruTest = 32
        CZ6 = 33
        CZ8 = 34
        AT6 = 35
        AT9 = 36
        B6 = 37
        B8 = 38
        BZ6 = 39
        AR6 = 40
        AR8 = 41
        A11Monotraite = 42

    End Enum

End Namespace
