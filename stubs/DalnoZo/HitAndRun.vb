' Replaces the maker's DalnoZo.Radical library (not available): the link to a running game. Reading
' the game's memory needs the game, which is not here: Util finds no game process, so the editor
' shows its own message, and Memory is a stand-in whose members can't read anything.
Imports Microsoft.DirectX

Namespace Radical.Simpsons.HitAndRun

    Public Module Util

        ''' <summary>
        ''' The game's process, or Nothing when the game is not running.
        ''' </summary>
        Public Function GetGameProcess(ByRef ProcessHandle As IntPtr) As Process
            Dim Game As Process = Process.GetProcessesByName("Simpsons").FirstOrDefault
            If Game IsNot Nothing Then ProcessHandle = Game.Handle
            Return Game
        End Function

        ''' <summary>
        ''' The player character's position and rotation about Y.
        ''' </summary>
        Public Sub GetLocationFromGame(ByRef Pos As Vector3, ByRef RotY As Single)
            Dim Game As Process = GetGameProcess(Nothing)
            If Game Is Nothing Then Throw New Exception("Could not find a running instance of The Simpsons: Hit & Run.")
            Dim Memory As New Memory(Game)
            Dim Character As UInteger = Memory.Player(Memory.CharacterManager)
            Pos = Memory.CharacterPosition(Character)
            RotY = Memory.CharacterRotation(Character)
        End Sub
    End Module

    ''' <summary>
    ''' Stand-in for the reader of the game's memory: none of its members can read it here.
    ''' </summary>
    Public Class Memory

        Public Sub New(ByVal Process As Process)
            Throw New NotSupportedException("Reading the game's memory is not supported.")
        End Sub

        Public ReadOnly Property CharacterManager As UInteger
            Get
                Throw New NotSupportedException
            End Get
        End Property

        Public Function Player(ByVal CharacterManager As UInteger) As UInteger
            Throw New NotSupportedException
        End Function

        Public Function CharacterInCar(ByVal Character As UInteger) As Boolean
            Throw New NotSupportedException
        End Function

        Public Function CharacterCar(ByVal Character As UInteger) As UInteger
            Throw New NotSupportedException
        End Function

        Public Function CarMatrix(ByVal Car As UInteger) As Matrix
            Throw New NotSupportedException
        End Function

        Public Function CharacterPosition(ByVal Character As UInteger) As Vector3
            Throw New NotSupportedException
        End Function

        Public Function CharacterRotation(ByVal Character As UInteger) As Single
            Throw New NotSupportedException
        End Function
    End Class
End Namespace
