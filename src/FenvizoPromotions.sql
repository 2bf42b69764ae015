-- Offers of the promotions screen (PromotionService): percent, amount or buy-X-get-Y on chosen
-- products or a whole main category, for a period; IsActive is the screen's on/off switch.
IF OBJECT_ID('dbo.FenvizoPromotion','U') IS NULL
CREATE TABLE dbo.FenvizoPromotion(
 PromotionID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
 Title nvarchar(200) NOT NULL,
 StartsOn date NOT NULL,
 EndsOn date NOT NULL,
 IsActive bit NOT NULL DEFAULT(1),
 Scope nvarchar(20) NOT NULL,
 CategoryID int NULL,
 Kind nvarchar(20) NOT NULL,
 Discount decimal(18,4) NOT NULL,
 BuyQty int NOT NULL,
 GiftQty int NOT NULL);
IF OBJECT_ID('dbo.FenvizoPromotionProduct','U') IS NULL
CREATE TABLE dbo.FenvizoPromotionProduct(
 PromotionID int NOT NULL,
 ProductID int NOT NULL,
 PRIMARY KEY(PromotionID, ProductID));
