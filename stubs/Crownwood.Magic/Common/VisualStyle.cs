// Stand-in for the Magic library (Crownwood.Magic.Common): the visual style the designer files set.
namespace Crownwood.Magic.Common
{
    public enum VisualStyle { IDE, Plain }
}
