namespace LORLEDOR.Communication.Socket.Concretes
{
    public partial class ApexZDriverTranslator_v210 : ApexZDriverTranslator_v200
    {
    }
}
