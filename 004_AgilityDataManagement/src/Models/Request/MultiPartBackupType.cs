/*
 * Distinguishes two kinds of multipart backup content: a string or a byte array.
 */
using System.Net.Http;

namespace AgilityDataManagement.Models.Request
{
    public enum MultiPartBackupType
    {
        String,
        ByteArrayContent
    }
}
