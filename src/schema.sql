-- The shops (product levels) and the shops linked to each promotion price group, with the staff member who saved the link.
CREATE TABLE IF NOT EXISTS ProductLevel (
    ProductLevelID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    ProductLevelName VARCHAR(100) NOT NULL
);
CREATE TABLE IF NOT EXISTS PromotionShopLink (
    PriceGroupID INT NOT NULL,
    ProductLevelID INT NOT NULL,
    UpdateStaffID INT NOT NULL,
    PRIMARY KEY (PriceGroupID, ProductLevelID),
    FOREIGN KEY (ProductLevelID) REFERENCES ProductLevel (ProductLevelID)
);
