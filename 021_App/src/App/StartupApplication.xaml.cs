namespace App
{
    public sealed partial class StartupApplication
    {
    }
}
