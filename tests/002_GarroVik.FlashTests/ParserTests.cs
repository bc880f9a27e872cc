/*
 * Reads firmware images in the Cypress row format, the XML flash image container and the base64
 * TEA format, and checks the flash data each parser yields. Each test builds a fresh parser and
 * feeds it either a file from the firmware folder beside the test assembly or an inline string. It
 * then reads the parser's FlashData or its row list.
 */
using System;
using System.IO;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool.FlashData;
using GarroVik.FlashTool.Parser;
using Xunit;

namespace GarroVik.Communication.FlashTests
{
    /// <summary>The image formats the flashers take besides plain Intel hex.</summary>
    public class ParserTests
    {
        /// <summary>
        /// The firmware folder is looked up next to the built test assembly, so the image files
        /// have to be in the output directory.
        /// </summary>
        private static readonly string Firmware = Path.Combine(Path.GetDirectoryName(typeof(ParserTests).Assembly.Location), "firmware");

        [Fact]
        public void CypressRowsKeepArrayRowDataAndLineChecksum()
        {
            var parser = new CypressParser { FlashData = new FlashData() };
            Assert.Equal(ECommunicationError.OK, parser.readHexFile(Path.Combine(Firmware, "app.cyacd")));
            // the header line (silicon ID) is skipped; one entry per row line
            Assert.Equal(4, parser.CypressFlashImage.Count);
            var row = parser.CypressFlashImage[1];
            Assert.Equal(new byte[] { 0x00, 0x21, 0x00 }, row.aInfo);   // array, row number little endian
            Assert.Equal(128, row.aData.Length);
            // The checksum byte, the row byte 0x21, the data length 128 (0x80) and every data byte
            // must add up to a sum whose low byte is zero. The array byte and the high bytes of
            // row and length are zero and add nothing.
            int sum = row.bCS + 0x21 + 0x80;
            foreach (byte b in row.aData) sum += b;
            Assert.Equal(0, sum & 0xFF);
            // a line that is not hex is refused
            Assert.Equal(ECommunicationError.IMAGEFILE_READ_ERROR, parser.readHexData(":00002X0080"));
        }

        [Fact]
        public void ContainerWithIntelHexImageGivesItsBytes()
        {
            string xml = "<flashImageContainer Version=\"1\"><FlashImageData>"
                + "<FlashImageDataElement TypeEnum=\"APPLICATION\" Format=\"INTELHEX\" Address_Start=\"0x0\" Address_End=\"0x3\">"
                + "<Image><![CDATA[:0400100001020304E2\n:00000001FF\n]]></Image></FlashImageDataElement>"
                + "</FlashImageData></flashImageContainer>";
            var parser = new SolleDex();
            // The CDATA record puts 01 02 03 04 at 0x0010. Its checksum E2 is the two's complement
            // of 04+00+10+00+01+02+03+04 = 0x1E.
            Assert.Equal(ECommunicationError.OK, parser.readHexData(xml));
            var data = Assert.IsType<FlashDataJos>(parser.FlashData);
            Assert.Equal(SolleDex.EFlashImageFormat.INTELHEX, data.ImageFormat);
            Assert.False(data.IsBootloader);
            // Bytes 0x0F and 0x14 on either side of the record stay 0xFF, the fill for flash that
            // no record writes.
            Assert.Equal(new byte[] { 0xFF, 1, 2, 3, 4, 0xFF }, new ArraySegment<byte>(data.FlashImageData, 0x0F, 6));
            // XML cut off before its closing tags comes back as a parsing error code, not as an
            // exception.
            Assert.Equal(ECommunicationError.FLASHIMAGE_PARSING_ERROR, parser.readHexData("<flashImageContainer><FlashImageData>"));
        }

        [Fact]
        public void ContainerFileGivesTheFlashDataOfItsText()
        {
            string file = Path.Combine(Firmware, "app_ld.jos");
            var fromText = new SolleDex();
            Assert.Equal(ECommunicationError.OK, fromText.readHexData(File.ReadAllText(file)));
            var fromFile = new SolleDex();
            Assert.Equal(ECommunicationError.OK, fromFile.readHexFile(file));
            // Reading the file and reading its text must give the same image bytes.
            Assert.Equal(fromText.FlashData.FlashImageData, Assert.IsType<FlashDataJos>(fromFile.FlashData).FlashImageData);
        }

        [Fact]
        public void TeaImageIsKeptAsItsEncryptedBytes()
        {
            var parser = new TeaHexFileParser();
            Assert.Equal(ECommunicationError.OK, parser.readHexData(Convert.ToBase64String(new byte[] { 0x5A, 0xA5, 0x10 })));
            // at the start of the flash block, written from its first byte to its last
            Assert.Equal(new byte[] { 0x5A, 0xA5, 0x10, 0xFF }, new ArraySegment<byte>(parser.FlashData.FlashImageData, 0, 4));
            // The size counts only the three decoded bytes, not the 0xFF fill after them.
            Assert.Equal(3, parser.FlashData.FlashImageSize);
            // Text that is not base64 ends in a FormatException thrown out of readHexData, not in
            // an error code.
            Assert.Throws<FormatException>(() => parser.readHexData("not base64!"));
        }
    }
}
