using System.IO;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool.AppHeader;
using GarroVik.FlashTool.DataTypes;
using GarroVik.FlashTool.Parser;
using Xunit;

namespace GarroVik.Communication.FlashTests
{
    /// <summary>The MCU family an app header's model falls in decides whether the header parses and which platform it names.</summary>
    public class AppHeaderFamilyTests
    {
        [Fact]
        public void PicHeaderOfTheHandsetImageParsesAndEachModelFallsInItsFamily()
        {
            var parser = new IntelHexFileParser();
            string file = Path.Combine(Path.GetDirectoryName(typeof(AppHeaderFamilyTests).Assembly.Location), "firmware", "app_pic_hstouch.hex");
            Assert.Equal(ECommunicationError.OK, parser.readHexFile(file));
            var header = Assert.IsType<AppInfoHeaderRev6>(parser.AppInfoHeader);
            Assert.Equal(EMCUFamilyType.PIC18, header.MCUType);
            Assert.Equal(ETargetPlatformType.PIC, header.TargetPlatform);
            Assert.True(header.isProductVariantSupported(EProductType.HSTOUCH, EInternalProductVariant.STANDARD));
            // the models the header search takes lie in their family's range
            header.MCUModel = EMCUModel.PIC18LFK22_LOW_VAL_OR_PIC18F44K22;
            Assert.Equal(EMCUFamilyType.PIC18, header.MCUType);
            header.MCUModel = EMCUModel.TLE9879QXA40;
            Assert.Equal(EMCUFamilyType.INFINEON_TLE, header.MCUType);
        }
    }
}
