-- Sample rows for the example: a customer with a wish record, two listings, one user key and
-- the master rows.
INSERT INTO 顧客管理 (顧客番号, 氏名, 担当者) VALUES (1, '山田 太郎', '佐藤');
INSERT INTO 顧客希望管理 (顧客番号, 希望番号, 物件種別, 種目コード, 沿線番号, 駅番号min, 駅番号max, 賃料min, 賃料max, 間取min, 間取max, 徒歩max, 距離)
  VALUES (1, 1, 0, '10', 1, 1, 3, 60000, 90000, 2, 103, 10, -1);
INSERT INTO T_取扱物件 (物件番号, 種別, 種目コード, HP公開, 沿線名, 駅名, 徒歩, 住所1, 住所2, 賃料, 共益費_管理費, 部屋数, 間取, 面積㎡, 階, 階建, 西暦築年月)
  VALUES (101, 0, '10', 1, '東横線', '中目黒', 6, '東京都', '目黒区上目黒1-2', 85000, 3000, 1, 'LDK', 35.2, 4, 8, '2015/03');
INSERT INTO T_取扱物件 (物件番号, 種別, 種目コード, HP公開, 沿線名, 駅名, 徒歩, 住所1, 住所2, 賃料, 共益費_管理費, 部屋数, 間取, 面積㎡, 階, 階建, 西暦築年月)
  VALUES (102, 0, '01', 0, '東横線', '祐天寺', 9, '東京都', '目黒区祐天寺2-3', 68000, 0, 1, 'K', 22.5, 2, 2, '1998/10');
INSERT INTO 固定キーマスタ (モード, 固定キー, 固定キー定義) VALUES (0, '[[ %HP掲載中% ]]', 'SELECT 物件番号 FROM T_取扱物件 WHERE HP公開=True');
INSERT INTO 沿線マスタ VALUES (1, '東横線');
INSERT INTO 駅マスタ VALUES (1, 1, '渋谷'), (1, 2, '代官山'), (1, 3, '中目黒');
INSERT INTO 種目マスタ VALUES (0, 1, 'マンション'), (0, 2, 'アパート');
INSERT INTO 間取マスタ VALUES (1, 'K'), (2, 'DK'), (3, 'LDK');
