/*
 * Master page gallery data that adds nothing to BaseData.
 */
using DraraVan.Columns;
using DraraVan.Utilities;

namespace DraraVan.Data
{
    public class MasterPageGalleryData : BaseData
    {
        public MasterPageGalleryData()
        {
        }
    }
}
