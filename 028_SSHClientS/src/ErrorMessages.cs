// Hidden error texts of SSHClient (the obfuscator's member names; each returns its own name).
internal static class ErrorMessages
{
	internal static string cb()
	{
		return "cb";
	}

	internal static string cc()
	{
		return "cc";
	}

	internal static string cd()
	{
		return "cd";
	}

	internal static string cs()
	{
		return "cs";
	}
}
