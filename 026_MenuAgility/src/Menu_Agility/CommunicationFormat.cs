/*
 * Enumerates two communication formats, Aml and Xml.
 */
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;

namespace Menu_Agility
{
    public enum CommunicationFormat
    {
        Aml,
        Xml
    }
}
