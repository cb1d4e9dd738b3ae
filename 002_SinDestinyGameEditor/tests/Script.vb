Imports Microsoft.Xna.Framework
Imports SDL2

''' <summary>
''' A component that runs a step with the number of each frame (0 in Game.Initialize), and pushes
''' the mouse events a user would make. Steps leave a frame between an event and what depends on
''' it: SDL may hand an event pushed during a frame to the loop only after the next frame.
''' </summary>
Public Class Script
    Inherits GameComponent

    Private ReadOnly m_step As Action(Of Integer)
    Private m_frame As Integer

    Public Sub New(ByVal game As Game, ByVal stepAction As Action(Of Integer))
        MyBase.New(game)
        m_step = stepAction
    End Sub

    Public Overrides Sub Initialize()
        m_step(0)
    End Sub

    Public Overrides Sub Update(ByVal gameTime As GameTime)
        m_frame += 1
        m_step(m_frame)
    End Sub

    Public Shared Sub Motion(ByVal x As Integer, ByVal y As Integer)
        Dim evt As New SDL.SDL_Event()
        evt.type = SDL.SDL_EventType.SDL_MOUSEMOTION
        evt.motion.x = x
        evt.motion.y = y
        SDL.SDL_PushEvent(evt)
    End Sub

    Public Shared Sub Button(ByVal pressed As Boolean, ByVal x As Integer, ByVal y As Integer)
        Dim evt As New SDL.SDL_Event()
        evt.type = If(pressed, SDL.SDL_EventType.SDL_MOUSEBUTTONDOWN, SDL.SDL_EventType.SDL_MOUSEBUTTONUP)
        evt.button.button = SDL.SDL_BUTTON_LEFT
        evt.button.x = x
        evt.button.y = y
        SDL.SDL_PushEvent(evt)
    End Sub

    Public Shared Sub Wheel(ByVal notches As Integer)
        Dim evt As New SDL.SDL_Event()
        evt.type = SDL.SDL_EventType.SDL_MOUSEWHEEL
        evt.wheel.y = notches
        SDL.SDL_PushEvent(evt)
    End Sub

End Class
