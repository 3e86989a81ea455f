/*
 * Possible login outcomes: success, wrong email or password, no connection, or an internal error.
 */
namespace AgilityLogin;

public enum LoginResult
{
    Success,
    EmailPasswordWrong,
    CannotConnect,
    InternalError
}
