namespace LORLEDOR.Communication.IcpDas.Dcon
{
    /// <summary>
    /// A command used for synchronized Dcon communications.
    /// </summary>
    public interface IDconCommand
    {
        string Name { get; set; }
        bool ResponseExpected { get; set; }
        bool InitRequired { get; set; }
        IDconRequest Request { get; set; }
        IDconResponse Response { get; set; }
    }

    /// <summary>
    /// The text sent to a Dcon module, without checksum and carriage return.
    /// </summary>
    public interface IDconRequest
    {
        string Data { get; set; }
    }

    /// <summary>
    /// The text a Dcon module answered, without checksum and carriage return.
    /// </summary>
    public interface IDconResponse
    {
        string Data { get; set; }
    }
}
