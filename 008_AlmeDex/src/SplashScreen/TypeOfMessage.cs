namespace AlmeDex.SplashScreen
{
    /// <summary>
    /// Kind of a splash status text; it decides the text colour.
    /// </summary>
    public enum TypeOfMessage
    {
        Error,
        Warning,
        Success
    }
}
