/*
 * Defines the codes and shapes that the terminal executor exchanges with its engine: action codes
 * passed to each engine call, result and architecture codes, the session-id contract,
 * screen-recognition data, and a table of error messages keyed by numeric code. Screen recognition
 * pairs a screen name with row and text checks. The executor copies the whole screen, splits it
 * into rows of MaxColumnNumber characters, and returns the first screen whose checks all pass.
 */
using System.Collections.Generic;
using System.Linq;

namespace As400TerminalIntegration.Models
{
    //IBM Client Access HOD API code principal code for terminal integration
    public enum As400TerminalActions
    {
        /// <summary>
        /// ConnectToSession sends this with the session id and a fixed length of 4, then sends
        /// SetPresentationSpaceParams.
        /// </summary>
        ConnectSession = 1,
        DisconnectSession = 2,
        SendKeys = 3,
        WaitReadyState = 4,
        CopyPresentationSpace = 5,
        SearchPresentationSpace = 6,
        /// <summary>
        /// The engine reports the cursor as a linear position in Length, and ToRowColumn splits it:
        /// with 80 columns, position 161 gives (160/80)+1 = row 3 and 160%80+1 = column 1.
        /// </summary>
        GetCursorPosition = 7,
        /// <summary>
        /// The start is given as a position from ToPosition, so row 2, column 5 becomes (2-1)*80+5
        /// = 85.
        /// </summary>
        GetPresentationSpaceText = 8,
        /// <summary>
        /// Sent right after connecting with "0,0,24,80" and a length of 7.
        /// </summary>
        SetPresentationSpaceParams = 9,
        GetAvailableSessions = 10,
        ReserveFunction = 11,
        ReleaseFunction = 12,
        CopyOia = 13,
        GetFieldName = 14,
        CopyContentToPresentationSpace = 15,
        /// <summary>
        /// The numbers skip some values, so every member is set explicitly; a new member added
        /// without a number would take the previous value plus one.
        /// </summary>
        CallStorageManager = 17,
        Pause = 18,
        GetSystem = 20,
        ResetSystem = 21,
        GetSessionStatus = 22,
        StartHost = 23,
        GetSessionUpdateStatus = 24,
        StopHost = 25,
        SearchField = 30,
        SearchFieldPosition = 31,
        SearchFieldLength = 32,
        CopyContentToField = 33,
        CopyFieldContent = 34,
        /// <summary>
        /// The builder is empty and the length is 0; only the position argument carries the target
        /// coordinate.
        /// </summary>
        SetCursorPosition = 40,
        StartCloseInterception = 41,
        GetCloseInterceptionStatus = 42,
        StopCloseInterception = 43,
        StartKeyInterception = 50,
        GetKey = 51,
        GetKeyInterceptionStatus = 52,
        StopKeyInterception = 53,
        LockPresentationSpace = 60,
        SendFile = 90,
        ReceiveFile = 91,
        ConvertRowColToPosition = 99,
        StartConnection = 101,
        EndConnection = 102,
        PlayMacro = 110
    }
    //Return code for HOD API call results codes
    public enum As400TerminalResponse
    {
        Success = 0,
        Error = 1
    }
    /// <summary>
    /// The executor's Architecture field starts as x64.
    /// </summary>
    public enum ClientArchitecture
    {
        x64 = 0,
        x86 = 1
    }
    public interface IAs400ClientExecutor
    {
        /// <summary>
        /// Assigning a client to the executor reconnects only when this id differs from the session
        /// already connected.
        /// </summary>
        string SessionId { get; }
    }
    /// <summary>
    /// A default instance has a null ScreenParams, which FindMatchingScreen cannot iterate; an
    /// empty list makes the screen match any screen text.
    /// </summary>
    public struct As400ScreenRecognition
    {
        string screenName;
        List<As400ScreenRecognitionParams> screenParams;

        public string ScreenName { get => screenName; set => screenName = value; }
        public List<As400ScreenRecognitionParams> ScreenParams { get => screenParams; set => screenParams = value; }
    }
    public struct As400ScreenRecognitionParams
    {
        /// <summary>
        /// This is a 1-based row. FindMatchingScreen reads row Row-1, so 0 or a row past the copied
        /// screen throws.
        /// </summary>
        int row;
        /// <summary>
        /// This is matched with string.Contains as a case-sensitive substring anywhere in that
        /// row's 80 characters.
        /// </summary>
        string text;

        public int Row { get => row; set => row = value; }
        public string Text { get => text; set => text = value; }
    }
    /// <summary>
    /// The codes are not contiguous. A code missing from the table has no message, and indexing the
    /// dictionary with it throws KeyNotFoundException.
    /// </summary>
    public static class As400TerminalErrors
    {
        //Error list from API sent as error code  from IBM API calls
        public static Dictionary<int, string> ErrorsDictionary = new Dictionary<int, string>() {

            { 0, "A chamada foi completada com sucesso" },
            { 1, "Um erro ocorreu durante o processamento da chamada" },
            { 2, "O tipo de sessão é desconhecido ou inválido" },
            { 3, "O ID da sessão é desconhecido ou inválido" },
            { 4, "A ação solicitada não é válida" },
            { 5, "O parâmetro de comprimento era muito grande ou pequeno" },
            { 7, "A tecla é desconhecida ou inválida" },
            { 8, "O parâmetro é desconhecido ou inválido" },
            { 9, "O tempo de espera ocorreu" },
            { 10, "O parâmetro de posição do cursor é inválido" },
            { 11, "O parâmetro do comprimento é muito pequeno" },
            { 12, "O ponteiro de dados é inválido ou o endereço" },
            { 20, "O parâmetro do comprimento é muito pequeno" },
            { 21, "O parâmetro da coordenada é inválido" },
            { 22, "A função foi chamada com o SS, e o SS já está carregado" },
            { 23, "A função foi chamada sem SS, e o SS não está carregado" },
            { 24, "Não é possível carregar o arquivo de SS especificado" },
            { 25, "DLL do SS não correspondeu à sessão (configuração ou mudança de código da página)" },
            { 26, "Não é possível ler o sessão de configuração para configurar a sessão de SS" },
            { 27, "Não é possível escrever no arquivo de configuração para a sessão SS" },
            { 28, "Função de SS chamada enquanto existe ação de 'copyFieldContent' pendente." },
            { 31, "A string especificada pelo 'SS' não foi encontrada na janela indicada" },
            { 32, "O tamanho do campo correspondente é menor ou igual a zero" },
            { 34, "O parâmetro área de função é inválido" },
            { 35, "O parâmetro exit do a_func é desconhecida ou inválido" },
            { 36, "Tentando definir a área de função e func_area_val diferente de ZERO" },
            { 37, "Desvio transferido, mas sessão respectiva não está conectada" },
            { 38, "Reservando todas as sessões de HOST, mas a sessão indicada não está" },
            { 39, "Liberando todas as sessões de HOST, mas a sessão indicada não está" },
            { 40, "Nome da porta de APPC é inválido" },
            { 41, "A porta de APPC está sendo usada" },
            { 42, "Porta de APPC não encontrada" },
            { 43, "Falha ao alocar porta de APPC" },
            { 301, "Tempo de espera da API do Host" },
            { 302, "O host travou e não respondeu" },
            { 305, "Erro inesperado ao discar pela API do Hosthio" },
            { 308, "Erro de permissão na API de Hostio" },
            { 310, "O evento de comunicação é inválido" },
            { 311, "O ID do evento de comunicação é inválido" },
            { 9998, "Outro erro não identificado" },
            { 9999, "Método inválido ou indisponível" },
            { 61440, "Erro no sistema Windows" },
            { 61441, "Não existe nenhuma sessão disponível para abertura" },
            { 61442, "Erro ao enviar dados ao host" },
            { 61443, "Erro ao receber os dados do host" },
            { 61444, "Parâmetro incompleto ou inválido" }
        };
    }
}
