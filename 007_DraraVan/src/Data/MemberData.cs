/*
 * Declares MemberData, a BaseData subclass whose only member is an empty constructor.
 */
namespace DraraVan.Data {
  public class MemberData : BaseData {
    public MemberData() {
    }
  }
}
