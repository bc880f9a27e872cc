using GarroVik.ConfigToolClient;

namespace ConfigToolClient
{
    /// <summary>
    /// ConfigToolClient.exe, the program the client's help text names: it hands its arguments to
    /// ClsClientHandler.Execute, which ends the process with the result's absolute value as exit code.
    /// </summary>
    static class Program
    {
        static void Main(string[] args)
        {
            new ClsClientHandler(true).Execute(args);
        }
    }
}
